' Defines list items for a value editor, a typed list of them, and a design-time collection editor
' that fills the list. An item either holds its own name, numeric value and display text, or wraps
' an EnumMemberInfo that then supplies the name and number, and setters for those two are ignored.
' ToString chooses what the list shows from the item's DisplayMode, which the list can set on all
' its items at once. The collection editor adds a button that replaces the list's contents with
' the members of an enumeration chosen in an EnumerationPicker.
Imports System.ComponentModel
Imports Braretix.Network.Data.Lon.Drf

Namespace Lon

    Public Class ValueEditorItem

        Private m_MemberName As String = String.Empty


        <DefaultValue(""), Description("The name of an item in the enumeration")>
        Public Property MemberName As String
            Get
                ' When wrapping, this returns the localized name, while ToString in MemberName
                ' mode returns the unlocalized MemberName.
                If m_EnumMemberInfo Is Nothing Then
                    Return m_MemberName
                Else
                    Return m_EnumMemberInfo.LocalizedName
                End If
            End Get
            Set(value As String)
                ' Ignored when a member info is wrapped, since the getter then reads from it.
                If m_EnumMemberInfo Is Nothing Then
                    m_MemberName = value
                End If
            End Set
        End Property

        Private m_DisplayName As String = String.Empty


        <Description("The name to be displayed on the list."),
         DefaultValue("")>
        Public Property DisplayName As String
            Get
                Return m_DisplayName
            End Get
            Set(value As String)
                m_DisplayName = value
            End Set
        End Property

        Private m_NumericValue As Double = 0

        <Description("The numeric value used for saving the list."),
         DefaultValue(0)>
        Public Property NumericValue As Double
            Get
                ' When wrapping, the member's index is the value, and assignments are dropped.
                If m_EnumMemberInfo Is Nothing Then
                    Return m_NumericValue
                Else
                    Return m_EnumMemberInfo.MemberIndex
                End If
            End Get
            Set(value As Double)
                If m_EnumMemberInfo Is Nothing Then
                    m_NumericValue = value
                End If
            End Set
        End Property

        Private m_DisplayMode As ValueEditorMode = ValueEditorMode.DisplayName

        <DefaultValue(ValueEditorMode.DisplayName),
         Description("The value to be displayed on the list.")>
        Public Property DisplayMode As ValueEditorMode
            Get
                Return m_DisplayMode
            End Get
            Set(value As ValueEditorMode)
                m_DisplayMode = value
            End Set
        End Property

        Private m_EnumMemberInfo As EnumMemberInfo
        <Browsable(False)>
        Public ReadOnly Property EnumMemberInfo As EnumMemberInfo
            Get
                Return m_EnumMemberInfo
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' From here on MemberName and NumericValue follow the wrapped itemInfo.
        ''' </summary>
        Public Sub New(itemInfo As EnumMemberInfo)
            If m_EnumMemberInfo Is Nothing Then
                m_EnumMemberInfo = New EnumMemberInfo()
            End If
            m_EnumMemberInfo = itemInfo
        End Sub


        Public Sub New(itemInfo As EnumMemberInfo, displayName As String)
            Me.New(itemInfo)
            Me.DisplayName = displayName
        End Sub

        Public Sub New(numericValue As Double, displayName As String)

            m_NumericValue = numericValue
            m_DisplayName = displayName

        End Sub

        ''' <summary>
        ''' Without member info, the stored field for the mode is shown; with it, NumericValue shows
        ''' MemberIndex and MemberName the unlocalized name. Modes not listed are treated as
        ''' DisplayName.
        ''' </summary>
        Public Overrides Function ToString() As String
            If m_EnumMemberInfo Is Nothing Then
                Select Case m_DisplayMode
                    Case ValueEditorMode.NumericValue
                        Return m_NumericValue
                    Case ValueEditorMode.MemberName
                        Return m_MemberName
                    Case ValueEditorMode.DisplayName
                        Return m_DisplayName
                    Case Else
                        Return m_DisplayName
                End Select
            Else
                Select Case m_DisplayMode
                    Case ValueEditorMode.NumericValue
                        Return m_EnumMemberInfo.MemberIndex
                    Case ValueEditorMode.MemberName
                        Return m_EnumMemberInfo.MemberName
                    Case ValueEditorMode.DisplayName
                        ' Display text overrides the localized name only when set: a member
                        ' localized as "Off" with empty DisplayName shows "Off"; with DisplayName
                        ' "Stopped" it shows "Stopped".
                        If m_DisplayName = String.Empty Then
                            Return m_EnumMemberInfo.LocalizedName
                        End If
                        Return m_DisplayName
                    Case Else
                        If m_DisplayName = String.Empty Then
                            Return m_EnumMemberInfo.LocalizedName
                        End If
                        Return m_DisplayName
                End Select
            End If
        End Function
    End Class

    Public Class ValueEditorList
        Inherits List(Of ValueEditorItem)

        Private m_ModeDisplay As ValueEditorMode = ValueEditorMode.DisplayName

        Public Property ModeDisplay As ValueEditorMode
            Get
                Return m_ModeDisplay
            End Get
            Set(value As ValueEditorMode)
                m_ModeDisplay = value
                ' Pushes the mode onto the items present now; items added later keep their own
                ' DisplayMode, DisplayName by default.
                SetMode(value)
            End Set
        End Property

        Private Sub SetMode(mode As ValueEditorMode)
            For Each ValueEditorItem As ValueEditorItem In Me
                ValueEditorItem.DisplayMode = mode
            Next
        End Sub
    End Class

    Public Class ValueEditorListEditor
        Inherits System.ComponentModel.Design.CollectionEditor

        ''' <summary>
        ''' Declared WithEvents so the Handles clause wires the click handler; it is replaced each
        ''' time a collection form is created.
        ''' </summary>
        Private WithEvents m_SelectEnumButton As Button

        ''' <summary>
        ''' The most recently created form; EditValue and the click handler read the list being
        ''' edited from it.
        ''' </summary>
        Private m_EditorForm As System.ComponentModel.Design.CollectionEditor.CollectionForm

        Public Sub New()
            MyBase.New(GetType(ValueEditorList))
        End Sub


        Protected Overrides Function CreateCollectionForm() As System.ComponentModel.Design.CollectionEditor.CollectionForm
            m_EditorForm = MyBase.CreateCollectionForm()
            m_SelectEnumButton = New Button
            m_SelectEnumButton.Text = "Enumeration Picker..."
            m_SelectEnumButton.Size = New Size(184, 23)
            ' Sits 52 px above the bottom edge, e.g. form height 500 gives Top 500 - 23 - 52 =
            ' 425, and the bottom-left anchor keeps it there on resize.
            m_SelectEnumButton.Top = m_EditorForm.Height - m_SelectEnumButton.Height - 52
            m_SelectEnumButton.Left = 15
            m_SelectEnumButton.Anchor = AnchorStyles.Left Or AnchorStyles.Bottom
            m_EditorForm.Controls.Add(m_SelectEnumButton)
            SendContainerControlsToBack(m_EditorForm)


            Return m_EditorForm
        End Function

        ''' <summary>
        ''' Moves controls that contain children to the back of the z-order and leaf controls to the
        ''' front, so the added button is drawn above the form's container panels.
        ''' </summary>
        Private Sub SendContainerControlsToBack(frm As Form)
            Dim ctl As Control
            For Each ctl In frm.Controls
                If ctl.Controls.Count > 0 Then
                    ctl.SendToBack()
                Else
                    ctl.BringToFront()
                End If
            Next
        End Sub

        Public Overrides Function EditValue(context As System.ComponentModel.ITypeDescriptorContext, provider As System.IServiceProvider, value As Object) As Object

            ' The base call shows the form; its return value is discarded and the list is read
            ' back from the form's EditValue.
            MyBase.EditValue(context, provider, value)
            Return m_EditorForm.EditValue

        End Function

        Private Sub m_SelectEnumButton_Click(sender As System.Object, e As System.EventArgs) Handles m_SelectEnumButton.Click
            Using enumpick As New EnumerationPicker
                enumpick.ShowDialog()
                If enumpick.DialogResult = DialogResult.OK Then
                    ' Existing items are cleared only on OK, then replaced by one wrapping item
                    ' per member, in dictionary enumeration order.
                    CType(m_EditorForm.EditValue, ValueEditorList).Clear()
                    Dim File As TypeFile = enumpick.SelectedFile
                    Dim iIndex As Integer = enumpick.SelectedEnumIndex
                    Dim sName As String = ""
                    Dim nameList As Dictionary(Of Integer, EnumMemberInfo) = File.GetEnumerationMembersByIndex(iIndex, sName)
                    For Each pair As KeyValuePair(Of Integer, EnumMemberInfo) In nameList
                        Dim Value As New ValueEditorItem(pair.Value)
                        CType(m_EditorForm.EditValue, ValueEditorList).Add(Value)
                    Next
                End If
                ' Assigning EditValue back to itself makes the form react to the changed list, and
                ' this runs whether or not the picker returned OK.
                m_EditorForm.EditValue = m_EditorForm.EditValue
            End Using
        End Sub
    End Class
End Namespace
