' Lets the user edit the value of one tree-node field through an embedded multiple-value editor.
' On load it may build a substitute node from a port format, binds the resulting node to the
' editor, and sizes and centres itself from the editor's visible controls. On OK it saves the
' editor. When a substitute was used, it also copies the value back to the original field and
' persists it. Field, ResourceFormat and Application are read only in the load handler, so set
' them before showing the form.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.DataAccess
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.NeuronChip
Public Class ValueEditor
    Private m_Field As TreeNodeBase
    Private m_ResourceFormat As Braretix.Gpl.Model.Shapes.Blocks.PortFormat
    ''' <summary>
    ''' Node actually bound to the editor; it is the same object as m_Field unless a format
    ''' substitute was generated, which btnOK_Click checks by reference.
    ''' </summary>
    Private m_FieldToEdit As TreeNodeBase
    Private m_Application As GplApplication

    Public Sub New()

        MyBase.New()

        InitializeComponent()

    End Sub

    Public Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(ByVal value As GplApplication)
            Me.m_Application = value
        End Set
    End Property
    Public Property ResourceFormat() As PortFormat
        Get
            Return m_ResourceFormat
        End Get
        Set(ByVal value As PortFormat)
            m_ResourceFormat = value
        End Set
    End Property

    Public Property Field() As TreeNodeBase
        Get
            Return m_Field
        End Get
        Set(ByVal value As TreeNodeBase)
            m_Field = value
        End Set
    End Property

    Public Property SingleFieldNameOverride() As String
        Get
            Return Me.MultipleValueEditor1.SingleNodeFieldNameOverride
        End Get
        Set(ByVal Value As String)
            Me.MultipleValueEditor1.SingleNodeFieldNameOverride = Value
        End Set
    End Property

    Private Sub ValueEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        Me.m_FieldToEdit = Me.m_Field

        ' Fixes the editor width at 200 pixels and keeps its current height.
        MultipleValueEditor1.EditorsSize = New System.Drawing.Size(200, Me.MultipleValueEditor1.EditorsSize.Height)

        If Not (m_ResourceFormat Is Nothing) Then
            m_FieldToEdit = Braretix.Gpl.UI.UIPlatforms.NeuronChip.NetworkFieldGenerator.GenerateNetworkFieldFromFormat(Me.m_Application, m_Field, Me.m_ResourceFormat)
        End If

        If TypeOf m_FieldToEdit Is EnumTreeNode Then
            ' For enum nodes, free typing in the combo is allowed only when numeric values are not
            ' validated.
            Me.MultipleValueEditor1.AllowComboEditing = Not CType(m_FieldToEdit, EnumTreeNode).ValidateNumericValues
        End If
        Me.MultipleValueEditor1.InheritObject = False
        Me.MultipleValueEditor1.ObjectToBind = m_FieldToEdit

        'Computes the desired form client size
        Dim mw As Integer = 0
        GetMaximumRightBound(MultipleValueEditor1, mw)
        ' Width is the rightmost visible label, combo or radio edge plus 60, so mw = 240 gives
        ' 300. Height stacks the editor's preferred height, the gap down to Panel1, Panel1 itself
        ' and the editor's top offset.
        Me.ClientSize = New Size(mw + 60, Me.MultipleValueEditor1.PreferredHeight + (Panel1.Top - MultipleValueEditor1.Bottom) + Panel1.Height + MultipleValueEditor1.Top)
        ' Centres over the owner only when the form was shown with one.
        If Not Owner Is Nothing Then
            Left = CInt(Owner.Left + (Owner.Width - Me.Width) / 2)
            Top = CInt(Owner.Top + (Owner.Height - Me.Height) / 2)
        End If
    End Sub

    ''' <summary>
    ''' currentMax is ByRef, so every recursion level updates one running maximum. Children of
    ''' hidden controls are still visited, and with no matching control it stays at its starting
    ''' value.
    ''' </summary>
    Private Sub GetMaximumRightBound(ByVal fromControl As Control, ByRef currentMax As Integer)
        For Each c As Control In fromControl.Controls
            Select Case True
                Case TypeOf c Is Label, TypeOf c Is ComboBox, TypeOf c Is RadioButton
                    If c.Visible Then
                        If c.Right > currentMax Then currentMax = c.Right
                    End If
            End Select
            GetMaximumRightBound(c, currentMax)
        Next
    End Sub

    Private Sub ValueEditor_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Close in btnOK_Click also raises FormClosed, so Cancel runs after a successful save
            ' too; failures are only logged.
            Me.MultipleValueEditor1.Cancel()
        Catch ex As Exception
            ErrorManager.LogError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' While the editor reports an error, OK does nothing and the dialog stays open.
        If Not Me.MultipleValueEditor1.IsInError Then
            Try
                Me.MultipleValueEditor1.Save()
                If Not m_FieldToEdit Is m_Field Then
                    If TypeOf m_FieldToEdit Is EnumTreeNode Then
                        m_Field.Value = CType(m_FieldToEdit, EnumTreeNode).NumericValue
                    Else
                        m_Field.Value = m_FieldToEdit.Value
                    End If
                    ' Saves through the owning entity when there is one, otherwise saves the field
                    ' directly.
                    If Not m_Field.OwnerEntity Is Nothing Then
                        m_Field.OwnerEntity.Save()
                    Else
                        m_Field.Save()
                    End If
                End If

                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Catch ex As FieldValueOutOfRangeException
                MessageBox.Show(ex.Message, _
                    ApplicationInformation.ApplicationName, _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Error)

            Catch ex As Exception
                ErrorManager.LogError(ex)
            End Try
        End If
    End Sub

End Class
End Namespace
