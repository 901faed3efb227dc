' Edits a copy of a tree node value in a dialog, leaving the caller's node untouched. Assigning
' `Value` clones the node and its format and copies the raw value onto the clone. On load, the
' form binds its editor to that clone, titles itself with `FormName` and the owner entity's name,
' and sizes itself to the editor. The caller must set `Application`, `Resource` and a non-null
' `Value` before the form loads, because the load handler dereferences all three. After the dialog
' returns OK, the caller reads the result from `EditedNode`.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.ShortStack

    ''' <summary>
    ''' UI settings dialog box for an Set Drf Dialog
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SetTreeNodeBaseValueForm
        Inherits Braretix.Network.Win.ObjectForm

        ''' <summary>
        ''' Gets the edited <see cref="TreeNodeBase"/>
        ''' </summary>
        ''' <value></value>
        ''' <remarks>This is a clone of the <see cref="Value"/> passed to the form</remarks>
        Public ReadOnly Property EditedNode() As Braretix.Network.Data.Lon.Drf.TreeNodeBase
            Get
                ' This stays Nothing until `Value` has been assigned a non-null node.
                Return Me.m_EditedNode
            End Get
        End Property


        Private m_Application As GplApplication

        Public Property Application() As GplApplication
            Get
                Return Me.m_Application
            End Get
            Set(ByVal value As GplApplication)
                m_Application = value
            End Set
        End Property


        Private m_Value As Braretix.Network.Data.Lon.Drf.TreeNodeBase
        ''' <summary>
        ''' Gets the edited value
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property Value() As Braretix.Network.Data.Lon.Drf.TreeNodeBase
            Get
                Return Me.m_Value
            End Get
            Set(ByVal value As Braretix.Network.Data.Lon.Drf.TreeNodeBase)
                Me.m_Value = value
                ' Assigning Nothing clears `Value` but leaves any earlier clone in `EditedNode`.
                If Me.m_Value Is Nothing = False Then
                    'Clone the node
                    Me.m_EditedNode = Me.m_Value.Clone
                    'Clone the format too, a shared format makes wrong limit values appear
                    m_EditedNode.Format = m_Value.Format?.Clone
                    Try
                        ' If copying the raw value fails, a warning is shown and the clone keeps
                        ' whatever value cloning gave it, so the setter never throws from this
                        ' step.
                        Me.m_EditedNode.RawValue = Me.m_Value.RawValue
                    Catch ex As Exception
                        MessageBox.Show(String.Format("An error occured when reading the value: {0}", ex.Message), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try

                End If
            End Set
        End Property

        ''' <summary>
        ''' This is the first word of the title. For an owner entity named Pump, the title reads
        ''' "Set Pump Value".
        ''' </summary>
        Public Const DefaultFormName As String = "Set"

        Private m_FormName As String = DefaultFormName

        Public Property FormName() As String
            Get
                Return m_FormName
            End Get
            Set(ByVal value As String)
                m_FormName = value
            End Set
        End Property

        Private m_Resource As ShortStackResource

        Public Property Resource() As ShortStackResource
            Get
                Return Me.m_Resource
            End Get
            Set(ByVal value As ShortStackResource)
                Me.m_Resource = value
            End Set
        End Property


        Private FieldHeight As Integer = 30
        Private OKCancelHeight As Integer = 46
        Private TopHeight As Integer = 38
        Private m_EditedNode As TreeNodeBase

        Private Sub SetTreeNodeBaseValueForm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

            ' The editor creator gets the project and the resource so that editors match the
            ' resource.
            Me.MultiplePropertyEditor1.PropertyEditorCreator = New ShortStackPropertyEditorCreator(Me.Application.ProjectManager.Project, Me.Resource)
            ' Fails if `Value` was not set before loading.
            Me.Text = String.Format("{0} {1} Value", Me.m_FormName, Me.m_Value.OwnerEntity.Name)
            Me.ObjectToBind = Me.EditedNode
            Me.InheritObject = False
            Me.MultiplePropertyEditor1.Padding = New Padding(16, 16, 16, 0)
            ' Height is capped at 432 for the editor area plus the button panel. A preferred
            ' height of 600 gives 432 plus the panel, while 300 gives 300 plus the panel.
            Me.ClientSize = New Size(Me.ClientSize.Width, Math.Min(Me.MultiplePropertyEditor1.PreferredSize.Height, 432) + Me.Panel1.Height)
            Me.CenterToParent()
        End Sub

        Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
            ' While the bound editor reports an error, OK leaves the dialog open and the edit is
            ' not accepted.
            If Not IsInError Then
                DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End Sub

        Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
            ' On cancel, the clone is simply dropped and the caller's `Value` is never touched.
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub
    End Class

End Namespace
