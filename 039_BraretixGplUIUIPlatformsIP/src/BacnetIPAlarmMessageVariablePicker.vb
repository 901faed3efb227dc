' Provides a read-only drop-down that inserts alarm message variables into the text box currently
' active in a TextPropertyEditor. The list is built once from the variables available for the
' given BACnet object type. Index 0 always holds a prompt entry, and the control's width is sized
' to fit the widest entry. When the user commits a choice, the variable's delimited text is
' inserted at the caret. The list then snaps back to the prompt, and the m_InnerChange flag makes
' the commit handler ignore that programmatic reset.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Win

Public Class BacnetIPAlarmMessageVariablePicker
    Inherits ComboBox

#Region "Private Members"

    ''' <summary>
    ''' Set to True around code that changes SelectedIndex itself, so OnSelectionChangeCommitted
    ''' does not treat the change as a user pick.
    ''' </summary>
    Private m_InnerChange As Boolean
    Private m_Editor As TextPropertyEditor
    Private m_ObjectType As ObjectType

    Private Class VariableItem

        Public ReadOnly Property Variable() As BacnetIPAlarmMessageVariableInfo
            Get
                Return m_Variable
            End Get
        End Property
        Private m_Variable As BacnetIPAlarmMessageVariableInfo

        Public Sub New(ByVal variable As BacnetIPAlarmMessageVariableInfo)
            m_Variable = variable
        End Sub

        Public Overrides Function ToString() As String
            Return m_Variable.Description
        End Function

    End Class

#End Region

#Region "Constructor And Dispose"

    Public Sub New(ByVal editor As TextPropertyEditor, ByVal objectType As ObjectType)
        MyBase.New()
        ' With DropDownList the user can only pick existing entries and cannot type free text into
        ' the box.
        DropDownStyle = ComboBoxStyle.DropDownList
        m_Editor = editor
        m_ObjectType = objectType
        InitItems()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        m_Editor = Nothing
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Private Methods"

    Private Sub InitItems()
        If Items.Count <> 0 Then Items.Clear()
        Dim max As Integer = 0
        Using g As System.Drawing.Graphics = CreateGraphics()
            Items.Add("Insert variable...")
            ' Each entry's width is its measured text width plus 10 pixels, rounded by CInt. For
            ' example, a 90.4 px prompt gives 100, and a 130.6 px description gives 141, so Width
            ' ends up as 141.
            max = CInt(g.MeasureString(Items(0).ToString(), Font).Width + 10)
            For Each variable As BacnetIPAlarmMessageVariableInfo In BacnetIPAlarmMessageVariableManager.GetAlarmMessageVariablesForObjectType(m_ObjectType)
                max = Math.Max(max, CInt(g.MeasureString(variable.Description, Font).Width + 10))
                Items.Add(New VariableItem(variable))
            Next
        End Using
        Width = max
        m_InnerChange = True
        SelectedIndex = 0
        m_InnerChange = False
    End Sub

#End Region

#Region "Overrides Of ComboBox"

    Protected Overrides Sub OnSelectionChangeCommitted(ByVal e As System.EventArgs)
        MyBase.OnSelectionChangeCommitted(e)
        ' Acts on any user commit, whether the list is open or closed. Index 0 is the prompt and
        ' inserts nothing.
        If Not m_InnerChange Then
            If SelectedIndex > 0 Then
                Dim p As VariableItem = TryCast(Items(SelectedIndex), VariableItem)
                If Not p Is Nothing Then
                    ' An insert happens only when the editor's active control is a TextBox. If it
                    ' is not, nothing is inserted, but the picker still resets to the prompt
                    ' below.
                    Dim tb As TextBox = TryCast(m_Editor.GetActiveControl(), TextBox)
                    If Not tb Is Nothing Then
                        Dim variable As String = p.Variable.FormatVariable(BacnetIPAlarmMessageVariableManager.VariableFormatLeftDelimiter, BacnetIPAlarmMessageVariableManager.VariableFormatRightDelimiter)
                        ' Assigning SelectedText replaces any selected text and leaves the caret
                        ' just after the inserted variable.
                        tb.SelectedText = variable
                        ' The caret position is saved before Focus and restored afterwards, so
                        ' moving focus back to the text box does not change where the caret sits.
                        Dim s As Integer = tb.SelectionStart
                        Dim l As Integer = tb.SelectionLength
                        tb.Focus()
                        tb.SelectionStart = s
                        tb.SelectionLength = l
                    End If
                End If
            End If
            ' The reset happens after every user commit, including one on the prompt, so the box
            ' always shows the prompt again.
            m_InnerChange = True
            SelectedIndex = 0
            m_InnerChange = False
        End If
    End Sub

#End Region

End Class
