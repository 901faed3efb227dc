' A designer collection editor for EnumEditorList that customises the standard CollectionEditor
' form. After the base builds the form, CreateCollectionForm finds the OK, Add and Remove buttons
' by caption. It can hide Add and Remove, and it records where to place an optional "Enumeration
' Picker..." button. The picker replaces the list's contents with items built from the members of
' a chosen enum type. EditValue returns the form's DialogResult rather than the edited collection.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.Utils
Imports Braretix.Scheduler.UI.Forms
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Tool
Imports NLog
Namespace UI
Public Class EnumListEditor
	Inherits System.ComponentModel.Design.CollectionEditor
#Region "Private Fields"

  Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.UI)

  Private WithEvents m_SelectEnumButton As Button
  Private WithEvents m_EditorForm As CollectionEditor.CollectionForm
  Private WithEvents m_ButtonOK As Button

  Private m_EnableSelectEnumButton As Boolean = True
  Private m_EnableAddButton As Boolean = True
  Private m_Title As String = "Enum List Editor"
  ''' <summary>
  ''' Positions in form coordinates: m_Left comes from the Add button and m_Top from the OK button,
  ''' both summed up through their parent containers.
  ''' </summary>
  Private m_Left, m_Top As Long
#End Region

#Region "Constructor"

  Public Sub New()
    MyBase.New(GetType(EnumEditorList))
    EnableSelectEnumButton = False
    Title = "Enumeration Editor"
  End Sub

  Public Sub New(enablePicker As Boolean, enableAddRemove As Boolean, title As String)
    MyBase.New(GetType(EnumEditorList))
    EnableSelectEnumButton = If(enablePicker, False, False)
    EnableAddButton = enableAddRemove
    Me.Title = title
  End Sub

#End Region

#Region "Properties"

  Public Property EnableSelectEnumButton() As Boolean
    Get
      Return m_EnableSelectEnumButton
    End Get
    Set(ByVal Value As Boolean)
      m_EnableSelectEnumButton = Value
    End Set
  End Property

  Public Property EnableAddButton() As Boolean
    Get
      Return m_EnableAddButton
    End Get
    Set(ByVal Value As Boolean)
      m_EnableAddButton = Value
    End Set
  End Property
  ''' <summary>
  ''' Reading EditorForm before any form exists creates one through CreateCollectionForm, which
  ''' assigns m_EditorForm.
  ''' </summary>
  Private Property EditorForm() As CollectionEditor.CollectionForm
    Get
      If m_EditorForm Is Nothing Then
        CreateCollectionForm()
      End If
      Return m_EditorForm
    End Get
    Set(ByVal value As CollectionEditor.CollectionForm)
      m_EditorForm = value
    End Set
  End Property

  Public Property Title() As String
    Get
      Return m_Title
    End Get
    Set(ByVal Value As String)
      m_Title = Value
    End Set
  End Property

#End Region

#Region "Public Methods"
  Protected Overrides Function CreateCollectionForm() As System.ComponentModel.Design.CollectionEditor.CollectionForm
    m_EditorForm = MyBase.CreateCollectionForm()
    m_EditorForm.Text = Title

    ' Must run before the picker button is built, because it fills m_Left and m_Top that position
    ' the button.
    ResetButtons()

    If EnableSelectEnumButton Then
      m_SelectEnumButton = New Button()
      m_SelectEnumButton.Text = "Enumeration Picker..."
      m_SelectEnumButton.Size = New System.Drawing.Size(184, 23)
      m_SelectEnumButton.Location = New Point(m_Left, m_Top)
      m_SelectEnumButton.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
      m_EditorForm.Controls.Add(m_SelectEnumButton)

      ' Container controls go to the back and leaf controls to the front, so the button added
      ' directly to the form is not covered by the base form's layout panels.
      Me.SendContainerControlsToBack(m_EditorForm)
    End If

    Return m_EditorForm
  End Function

#End Region

#Region "Private Methods"
  Private Sub ResetButtons()

    For Each ctrl As Control In m_EditorForm.Controls
      SetButtonInSubcontrol(ctrl)
    Next

  End Sub
  Private Sub SetButtonInSubcontrol(ByVal value As Control)
    If TypeOf value Is Button Then
      ' Captions are compared after removing the "&" mnemonic marker and lowercasing, so "&Add"
      ' matches "add". Buttons with any other caption are left as they are, and non-button
      ' controls are searched recursively.
      Select Case value.Text.Replace("&", "").ToLower()
        Case "ok"
          m_ButtonOK = CType(value, Button)
          m_Top = GetTopValue(value)
        Case "add"
          value.Visible = EnableAddButton
          m_Left = GetLeftValue(value)
        Case "remove"
          value.Visible = EnableAddButton
        Case Else
          Return
      End Select
    Else
      For Each ctrl As Control In value.Controls
        SetButtonInSubcontrol(ctrl)
      Next
    End If
  End Sub
  Private Function GetLeftValue(ByVal value As Control) As Long
    ' Adds Left values up the parent chain until the parent is a Form. An Add button at Left 10
    ' inside a panel at Left 5 on the form gives 15.
    Return If(TypeOf value.Parent Is Form, value.Left, value.Left + GetLeftValue(value.Parent))
  End Function
  Private Function GetTopValue(ByVal value As Control) As Long
    Return If(TypeOf value.Parent Is Form, value.Top, value.Top + GetTopValue(value.Parent))
  End Function
  Private Sub SendContainerControlsToBack(ByVal frm As Form)
    For Each ctrl As Control In frm.Controls
      If ctrl.Controls.Count > 0 Then
        ctrl.SendToBack()
      Else
        ctrl.BringToFront()
      End If
    Next
  End Sub
  ''' <summary>
  ''' The base call shows the form. The return value is the form's DialogResult, not the edited
  ''' list.
  ''' </summary>
  Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
    MyBase.EditValue(context, provider, value)
    Return Me.EditorForm.DialogResult
  End Function

#End Region

#Region "Event"
  Private Sub SelectEnumButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_SelectEnumButton.Click
    Using f As New EnumerationPicker()
      f.LoadAssemblies()
      If f.ShowDialog() = DialogResult.OK Then

        ' The list being edited is cleared and refilled with one item per value of the selected
        ' enum type, in the order Tool.Enum.GetSortedValues returns.
        With CType(m_EditorForm.EditValue, EnumEditorList)
          .Clear()
          Dim tp As Type = f.SelectedItem
          For Each ei As System.Enum In Tool.[Enum].GetSortedValues(tp)
            Dim da As Braretix.Scheduler.Model.Enums.DisplayNameAttribute = Tool.Attribute.GetDisplayNameAttribute(ei)
            ' Index is the member's value converted to Int32, which throws OverflowException for
            ' values outside that range. Name, numeric value and display name come from the
            ' member's display-name attribute.
            Dim bi As EnumEditorItem = New EnumEditorItem(System.Convert.ToInt32(ei), da.Name, da.NumericValue, da.DisplayName)
            If TypeOf da Is Braretix.Scheduler.Model.Enums.DefaultValueAttribute Then
              bi.Default = CType(da, Braretix.Scheduler.Model.Enums.DefaultValueAttribute).Default
            End If
            .Add(bi)

          Next
        End With
        ' Assigning EditValue to itself makes the CollectionForm run its edit-value-changed
        ' handling, so the displayed members follow the replaced contents.
        m_EditorForm.EditValue = m_EditorForm.EditValue
      End If
    End Using

  End Sub

  Private Sub m_OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ButtonOK.Click
    ' Setting DialogResult on the form closes it when shown modally, and that value is what
    ' EditValue returns.
    Me.EditorForm.DialogResult = DialogResult.OK

  End Sub

#End Region
End Class
End Namespace
