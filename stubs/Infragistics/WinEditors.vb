' Stand-in for Infragistics.Win.UltraWinEditors (the commercial Infragistics editors): the called
' members only, on the Windows Forms combo box, text box, date picker and picture box.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinEditors

    Public Class EditorButtonBase
        Inherits KeyedSubObjectBase
        ''' <summary>
        ''' Nothing in this stub reads these button settings or draws the button on its editor,
        ''' whereas Infragistics shows editor buttons inside the editor with their appearance, text,
        ''' width and enabled state.
        ''' </summary>
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Text As String
        Public Property Width As Integer
        Public Property ButtonStyle As UIElementButtonStyle
    End Class

    Public Class EditorButton
        Inherits EditorButtonBase
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
    End Class

    Public Class DropDownEditorButton
        Inherits EditorButtonBase
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Property Control As Control
        Public Property RightAlignDropDown As DefaultableBoolean
        Public Property DropDownResizeHandleStyle As DropDownResizeHandleStyle
        Friend Owner As Control
        Private m_DropDown As ToolStripDropDown
        ''' <summary>Closes the drop down of Control.</summary>
        Public Sub CloseUp()
            If m_DropDown IsNot Nothing Then m_DropDown.Close()
        End Sub
        ''' <summary>Shows Control in a drop down under the editor that holds the button.</summary>
        Public Sub DropDown()
            If Control Is Nothing OrElse Owner Is Nothing OrElse IsDroppedDown Then Return
            If m_DropDown Is Nothing Then
                m_DropDown = New ToolStripDropDown() With {.Padding = Padding.Empty}
                m_DropDown.Items.Add(New ToolStripControlHost(Control) With {.AutoSize = False, .Size = Control.Size, .Margin = Padding.Empty})
                AddHandler m_DropDown.Closed, Sub() IsDroppedDown = False
            End If
            Control.Location = Point.Empty
            Control.Visible = True
            IsDroppedDown = True
            m_DropDown.Show(Owner, New Point(0, Owner.Height))
        End Sub
        Public Property IsDroppedDown As Boolean
    End Class

    Public Class EditorButtonsCollection
        Inherits KeyedSubObjectsCollectionBase(Of EditorButtonBase)
        Private ReadOnly m_Owner As Control
        Public Sub New()
        End Sub
        Friend Sub New(owner As Control)
            m_Owner = owner
        End Sub
        Protected Overrides Sub OnItemAdded(item As EditorButtonBase)
            If TypeOf item Is DropDownEditorButton Then DirectCast(item, DropDownEditorButton).Owner = m_Owner
        End Sub
        Public Overloads Sub AddRange(buttons As EditorButtonBase())
            MyBase.AddRange(buttons)
        End Sub
    End Class

    Public Class EditorButtonEventArgs
        Inherits EventArgs
        Public Sub New(button As EditorButtonBase, context As Object)
            Me.Button = button
            Me.Context = context
        End Sub
        Public ReadOnly Property Button As EditorButtonBase
        Public ReadOnly Property Context As Object
    End Class
    Public Delegate Sub EditorButtonEventHandler(sender As Object, e As EditorButtonEventArgs)

    Public Class BeforeEditorButtonDropDownEventArgs
        Inherits CancelEventArgs
        Public Sub New(button As DropDownEditorButton, context As Object)
            Me.Button = button
            Me.Context = context
        End Sub
        Public ReadOnly Property Button As DropDownEditorButton
        Public ReadOnly Property Context As Object
    End Class
    Public Delegate Sub BeforeEditorButtonDropDownEventHandler(sender As Object, e As BeforeEditorButtonDropDownEventArgs)

    ''' <summary>A combo box of value list items: Value is the selected item's data value.</summary>
    Public Class UltraComboEditor
        Inherits ComboBox
        Implements ISupportInitialize
        Private ReadOnly m_Items As New ValueListItemsCollection()
        Private m_ValueList As ValueList

        Public Sub New()
            m_Items.Changed = AddressOf SyncItems
            DropDownStyle = DropDownStyle.DropDown
        End Sub

        Public Shadows ReadOnly Property Items As ValueListItemsCollection
            Get
                Return If(m_ValueList IsNot Nothing, m_ValueList.ValueListItems, m_Items)
            End Get
        End Property

        Public Property ValueList As ValueList
            Get
                Return m_ValueList
            End Get
            Set(value As ValueList)
                m_ValueList = value
                If value IsNot Nothing Then value.ValueListItems.Changed = AddressOf SyncItems
                SyncItems()
            End Set
        End Property

        Private Sub SyncItems()
            Dim selected = SelectedItem
            MyBase.BeginUpdate()
            MyBase.Items.Clear()
            For Each i In Items
                MyBase.Items.Add(i)
            Next
            MyBase.EndUpdate()
            If selected IsNot Nothing AndAlso MyBase.Items.Contains(selected) Then MyBase.SelectedItem = selected
        End Sub

        Public Shadows Property DropDownStyle As Infragistics.Win.DropDownStyle
            Get
                Return If(MyBase.DropDownStyle = ComboBoxStyle.DropDownList, Infragistics.Win.DropDownStyle.DropDownList, Infragistics.Win.DropDownStyle.DropDown)
            End Get
            Set(value As Infragistics.Win.DropDownStyle)
                MyBase.DropDownStyle = If(value = Infragistics.Win.DropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property

        Public Shadows Property SelectedItem As ValueListItem
            Get
                Return TryCast(MyBase.SelectedItem, ValueListItem)
            End Get
            Set(value As ValueListItem)
                MyBase.SelectedItem = value
            End Set
        End Property

        ''' <summary>The data value of the selected item (the text when none is selected).</summary>
        Public Property Value As Object
            Get
                Dim i = SelectedItem
                If i IsNot Nothing Then Return i.DataValue
                If String.IsNullOrEmpty(Text) OrElse m_ShowingNullText Then Return Nothing
                Return Text
            End Get
            Set(value As Object)
                Dim found = Items.ValueListItemFromValue(value)
                If found IsNot Nothing Then
                    MyBase.SelectedItem = found
                ElseIf value Is Nothing Then
                    MyBase.SelectedIndex = -1
                Else
                    MyBase.SelectedIndex = -1
                    If MyBase.DropDownStyle <> ComboBoxStyle.DropDownList Then Text = value.ToString()
                End If
            End Set
        End Property

        Private m_NullText As String = String.Empty
        Private m_ShowingNullText As Boolean

        ''' <summary>The text shown while the editor holds no value (no item chosen, no text typed).</summary>
        Public Property NullText As String
            Get
                Return m_NullText
            End Get
            Set(value As String)
                Dim showNull = MyBase.SelectedIndex < 0 AndAlso (m_ShowingNullText OrElse String.IsNullOrEmpty(Text))
                m_NullText = If(value, String.Empty)
                If showNull Then
                    m_ShowingNullText = True
                    MyBase.Text = m_NullText
                    m_ShowingNullText = m_NullText <> String.Empty
                End If
            End Set
        End Property
        ''' <summary>
        ''' From here down, most properties only store their value and nothing in this stub reads
        ''' them. Infragistics applies them, for example sorting items by SortStyle and keeping
        ''' entries to the list with LimitToList.
        ''' </summary>
        Public Property SortStyle As ValueListSortStyle
        Public Property DisplayStyle As EmbeddableElementDisplayStyle
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property ButtonAppearance As AppearanceBase = New Appearance()
        Public Property ItemAppearance As AppearanceBase = New Appearance()
        Public Property UseAppStyling As Boolean
        Public Property UseOsThemes As DefaultableBoolean
        Public Property AutoCompleteMode2 As Integer
        Public Property AlwaysInEditMode As Boolean
        Public Property [ReadOnly] As Boolean
        Public Property ButtonStyle As UIElementButtonStyle
        Public Property DropDownButtonDisplayStyle As ButtonDisplayStyle
        Public Property DropDownResizeHandleStyle As DropDownResizeHandleStyle
        Public Property HasMRUList As Boolean
        Public Property LimitToList As Boolean
        Public Property MaxDropDownItems2 As Integer
        Public Property ShowOverflowIndicator As Boolean
        Public Property CheckedListSettings As Object
        Public Property BorderStyle As UIElementBorderStyle
        Public Property TextRenderingMode As TextRenderingMode
        Public ReadOnly Property ButtonsRight As New EditorButtonsCollection(Me)
        Public ReadOnly Property ButtonsLeft As New EditorButtonsCollection(Me)
        ''' <summary>
        ''' This ignores AlwaysInEditMode, while Infragistics keeps the editor in edit mode when
        ''' that property is set.
        ''' </summary>
        Public ReadOnly Property IsInEditMode As Boolean
            Get
                Return Focused
            End Get
        End Property

        Public Event ValueChanged As EventHandler
        Public Event SelectionChanged As EventHandler
        Public Event BeforeDropDown As CancelEventHandler
        Public Event AfterDropDown As EventHandler
        Public Event AfterCloseUp As EventHandler
        ''' <summary>
        ''' Nothing in this stub raises EditorButtonClick or BeforeEditorButtonDropDown, whereas
        ''' Infragistics raises them when an editor button is clicked or is about to drop down.
        ''' </summary>
        Public Event EditorButtonClick As EditorButtonEventHandler

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            If m_ShowingNullText AndAlso Text = m_NullText Then MyBase.OnTextChanged(e) : Return
            m_ShowingNullText = False
            MyBase.OnTextChanged(e)
            If MyBase.SelectedIndex < 0 Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnDropDown(e As EventArgs)
            Dim before As New CancelEventArgs()
            RaiseEvent BeforeDropDown(Me, before)
            If before.Cancel Then BeginInvoke(New MethodInvoker(Sub() DroppedDown = False)) : Return
            MyBase.OnDropDown(e)
            RaiseEvent AfterDropDown(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnDropDownClosed(e As EventArgs)
            MyBase.OnDropDownClosed(e)
            RaiseEvent AfterCloseUp(Me, EventArgs.Empty)
        End Sub

        Public Sub CloseEditorButtonDropDowns()
            DroppedDown = False
            For Each b In ButtonsRight.Concat(ButtonsLeft).OfType(Of DropDownEditorButton)() : b.CloseUp() : Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Event BeforeEditorButtonDropDown As BeforeEditorButtonDropDownEventHandler
        Public Function IsItemInList() As Boolean
            Return IsItemInList(Text)
        End Function
        Public Function IsItemInList(text As String) As Boolean
            Return Items.Any(Function(i) String.Equals(i.DisplayText, text, StringComparison.CurrentCultureIgnoreCase))
        End Function
    End Class

    ''' <summary>A text box with editor buttons.</summary>
    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize
        Public ReadOnly Property ButtonsRight As New EditorButtonsCollection(Me)
        Public ReadOnly Property ButtonsLeft As New EditorButtonsCollection(Me)
        Public Property Appearance As AppearanceBase = New Appearance()
        ''' <summary>
        ''' The text box here only stores NullText and never displays it, unlike Infragistics, which
        ''' shows it while the editor is empty.
        ''' </summary>
        Public Property NullText As String = String.Empty
        Public Property UseAppStyling As Boolean
        Public Property UseOsThemes As DefaultableBoolean
        Public Property AlwaysInEditMode As Boolean
        Public Property DisplayStyle As EmbeddableElementDisplayStyle
        Public Property AutoSize2 As Boolean
        Public Property ShowInkButton As ShowInkButton
        Public Shadows Property BorderStyle As UIElementBorderStyle
        Public Property TextRenderingMode As TextRenderingMode
        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = If(value Is Nothing, String.Empty, value.ToString())
            End Set
        End Property
        Public ReadOnly Property IsInEditMode As Boolean
            Get
                Return Focused
            End Get
        End Property
        Public Event ValueChanged As EventHandler
        ''' <summary>
        ''' As in the combo editor, these button events are never raised in this stub, because its
        ''' buttons are neither drawn nor clickable.
        ''' </summary>
        Public Event EditorButtonClick As EditorButtonEventHandler
        Public Event BeforeEditorButtonDropDown As BeforeEditorButtonDropDownEventHandler
        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub
        Public Sub CloseEditorButtonDropDowns()
            For Each b In ButtonsRight.Concat(ButtonsLeft).OfType(Of DropDownEditorButton)() : b.CloseUp() : Next
        End Sub
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Property NullTextAppearance As AppearanceBase = New Appearance()
        Public Property UseFlatMode As DefaultableBoolean
    End Class

    ''' <summary>A date and time editor on a DateTimePicker.</summary>
    Public Class UltraDateTimeEditor
        Inherits DateTimePicker
        Implements ISupportInitialize
        Public Sub New()
            Format = DateTimePickerFormat.Custom
            CustomFormat = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        End Sub
        Public Shadows Property Value As Object
            Get
                Return MyBase.Value
            End Get
            Set(value As Object)
                ' A null or DBNull value is dropped here and the previous date stays, while
                ' Infragistics accepts null and shows the editor empty.
                If value Is Nothing OrElse TypeOf value Is DBNull Then Return
                Dim d = CDate(value)
                If d < MinDate Then d = MinDate
                If d > MaxDate Then d = MaxDate
                MyBase.Value = d
            End Set
        End Property
        ''' <summary>Opens the calendar drop down (Alt+Down on the focused picker).</summary>
        Public Function DropDown() As Boolean
            Focus()
            SendKeys.Send("%{DOWN}")
            Return True
        End Function
        Public Property DateTime As Date
            Get
                Return MyBase.Value
            End Get
            Set(value As Date)
                MyBase.Value = value
            End Set
        End Property
        Private m_FormatString As String
        Private m_MaskInput As String
        ''' <summary>The display format; empty shows the value as MaskInput edits it.</summary>
        Public Property FormatString As String
            Get
                Return m_FormatString
            End Get
            Set(value As String)
                m_FormatString = value
                ApplyFormat()
            End Set
        End Property
        ''' <summary>The input mask ({LOC}hh:mm: hours 0-23 and minutes; tt: AM/PM; {time}); else the short date.</summary>
        Public Property MaskInput As String
            Get
                Return m_MaskInput
            End Get
            Set(value As String)
                m_MaskInput = value
                ApplyFormat()
            End Set
        End Property
        Private Sub ApplyFormat()
            Dim f = Globalization.CultureInfo.CurrentCulture.DateTimeFormat
            Dim mask = If(m_MaskInput, "").Replace("{LOC}", "")
            If Not mask.Contains("tt") Then mask = mask.Replace("hh", "HH")
            mask = mask.Replace("{time}", f.ShortTimePattern)
            If mask = "" OrElse mask.Contains("{") Then mask = f.ShortDatePattern
            CustomFormat = If(String.IsNullOrEmpty(m_FormatString), mask, m_FormatString)
            ShowUpDown = Not mask.Contains("d")
        End Sub
        Public Property DropDownButtonDisplayStyle As ButtonDisplayStyle
        Public Property SpinButtonDisplayStyle As ButtonDisplayStyle
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property UseAppStyling As Boolean
        Public Property DisplayStyle As EmbeddableElementDisplayStyle
        Public Property [ReadOnly] As Boolean
        Public Property ButtonStyle As UIElementButtonStyle
        Public Property AutoSelectionUpdate As Boolean
        Public Property MinimumDateTime As Date
            Get
                Return MinDate
            End Get
            Set(value As Date)
                MinDate = value
            End Set
        End Property
        Public Property MaximumDateTime As Date
            Get
                Return MaxDate
            End Get
            Set(value As Date)
                MaxDate = value
            End Set
        End Property
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public Property SpinIncrement As New Infragistics.Shared.DateTimeIncrement()
        Public Property SpinWrap As Boolean
        Public Property NullText As String
        Public Property ShowInkButton As ShowInkButton
        Public Property SelectionStart As Integer
        Public Property SelectionLength As Integer
    End Class

    ''' <summary>A picture box whose image may be given as an Image or an object.</summary>
    Public Class UltraPictureBox
        Inherits PictureBox
        Public Shadows Property Image As Object
            Get
                Return MyBase.Image
            End Get
            Set(value As Object)
                MyBase.Image = TryCast(value, Image)
            End Set
        End Property
        Public Property BorderShadowColor As Color
        Public Property BorderShadowDepth As Integer
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Shadows Property BorderStyle As UIElementBorderStyle
        Public Property ScaleImage As Integer
        Public Property UseAppStyling As Boolean
        Public Property ImageTransparentColor As Color
        Public Property DefaultImage As Image
    End Class

End Namespace
