' Stand-in for Infragistics.Win (the commercial Infragistics WinForms core library: appearances,
' value lists, UI elements, filters, embeddable editors): the called members only.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace Infragistics.Win

#Region "Enumerations"
    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum
    Public Enum GradientStyle
        [Default]
        None
        Vertical
        Horizontal
        BackwardDiagonal
        ForwardDiagonal
        Elliptical
        Rectangular
        Circular
        VerticalBump
        HorizontalBump
        GlassTop20
        GlassTop37
        GlassTop50
        GlassBottom20
        GlassBottom37
        GlassBottom50
        VerticalContinuous
        HorizontalContinuous
    End Enum
    Public Enum UIElementBorderStyle
        [Default]
        None
        Dotted
        Dashed
        Solid
        Inset
        Raised
        InsetSoft
        RaisedSoft
        Etched
        Rounded1
        Rounded4
        TwoColor
    End Enum
    Public Enum UIElementButtonStyle
        [Default]
        Button
        Button3D
        ButtonSoft
        Flat
        FlatBorderless
        Borderless
        Popup
        PopupBorderless
        PopupSoft
        PopupSoftBorderless
        WindowsXPCommandButton
        WindowsVista
        Office2007RibbonButton
        Office2010Button
        Office2010ToolbarButton
    End Enum
    Public Enum ButtonDisplayStyle
        Always
        OnMouseEnter
        OnMouseHover
        OnFocus
        OnMouseEnterOrFocus
        Never
    End Enum
    Public Enum DropDownStyle
        [Default]
        DropDown
        DropDownList
    End Enum
    Public Enum AlphaBlendMode
        [Default]
        Optimized
        Optimal
        Standard
        Disabled
    End Enum
    Public Enum HAlign
        [Default]
        Left
        Center
        Right
    End Enum
    Public Enum VAlign
        [Default]
        Top
        Middle
        Bottom
    End Enum
    Public Enum TextTrimming
        [Default]
        None
        Character
        Word
        EllipsisCharacter
        EllipsisWord
        EllipsisPath
    End Enum
    Public Enum TextRenderingMode
        [Default]
        GDIPlus
        GDI
    End Enum
    Public Enum ShowInkButton
        [Default]
        Always
        Never
        OnFocus
    End Enum
    Public Enum HeaderStyle
        [Default]
        Standard
        XPThemed
        WindowsXPCommand
        WindowsVista
    End Enum
    Public Enum EmbeddableElementDisplayStyle
        [Default]
        Standard
        Office2007
        Office2010
    End Enum
    Public Enum DropDownResizeHandleStyle
        [Default]
        None
        VerticalResize
        DiagonalResize
        ResizeGripAndAllEdges
    End Enum
    Public Enum BackHatchStyle
        [Default]
        None
        DarkUpwardDiagonal
        DarkDownwardDiagonal
        Percent50
    End Enum
    Public Enum ToolTipImage
        [Default]
        None
        Info
        [Error]
        Warning
    End Enum
    Public Enum ImageBackgroundStyle
        [Default]
        Centered
        Stretched
        Tiled
    End Enum
    Public Enum EmbeddableEditorArea
        [Default]
        Text
    End Enum
    <Flags>
    Public Enum DrawPhase
        None = 0
        BeforeDrawElement = 1
        BeforeDrawBackColor = 2
        AfterDrawBackColor = 4
        BeforeDrawImageBackground = 8
        BeforeDrawBorders = 16
        AfterDrawBorders = 32
        BeforeDrawForeground = 64
        BeforeDrawImage = 128
        AfterDrawImage = 256
        BeforeDrawFocus = 512
        AfterDrawFocus = 1024
        AfterDrawElement = 2048
        BeforeDrawChildElements = 4096
        AfterDrawChildElements = 8192
        BeforeDrawTheme = 16384
        AfterDrawForeground = 32768
    End Enum
    Public Enum ConversionDirection
        EditorToOwner
        OwnerToEditor
        DisplayToEditor
        EditorToDisplay
    End Enum
#End Region

#Region "Appearances"
    ''' <summary>The font part of an appearance.</summary>
    Public Class FontData
        Public Property Name As String
        Public Property SizeInPoints As Single
        Public Property Bold As DefaultableBoolean
        Public Property Italic As DefaultableBoolean
        Public Property Underline As DefaultableBoolean
        Public Property Strikeout As DefaultableBoolean

        ''' <summary>The font these settings make from <paramref name="baseFont"/>.</summary>
        Public Function ToFont(baseFont As Font) As Font
            If baseFont Is Nothing Then baseFont = Control.DefaultFont
            Dim style = baseFont.Style
            If Bold = DefaultableBoolean.True Then style = style Or FontStyle.Bold
            If Bold = DefaultableBoolean.False Then style = style And Not FontStyle.Bold
            If Italic = DefaultableBoolean.True Then style = style Or FontStyle.Italic
            If Underline = DefaultableBoolean.True Then style = style Or FontStyle.Underline
            If Strikeout = DefaultableBoolean.True Then style = style Or FontStyle.Strikeout
            Dim size = If(SizeInPoints > 0, SizeInPoints, baseFont.SizeInPoints)
            Dim family = If(String.IsNullOrEmpty(Name), baseFont.FontFamily.Name, Name)
            If style = baseFont.Style AndAlso size = baseFont.SizeInPoints AndAlso family = baseFont.FontFamily.Name Then Return baseFont
            Return New Font(family, size, style)
        End Function

        Public Sub Reset()
            Name = Nothing : SizeInPoints = 0 : Bold = DefaultableBoolean.Default : Italic = DefaultableBoolean.Default
            Underline = DefaultableBoolean.Default : Strikeout = DefaultableBoolean.Default
        End Sub
        Public Property BoldAsString As String
            Get
                Return Bold.ToString()
            End Get
            Set(value As String)
                Bold = ParseBoolean(value)
            End Set
        End Property
        Public Property ItalicAsString As String
            Get
                Return Italic.ToString()
            End Get
            Set(value As String)
                Italic = ParseBoolean(value)
            End Set
        End Property
        Public Property UnderlineAsString As String
            Get
                Return Underline.ToString()
            End Get
            Set(value As String)
                Underline = ParseBoolean(value)
            End Set
        End Property
        Public Property StrikeoutAsString As String
            Get
                Return Strikeout.ToString()
            End Get
            Set(value As String)
                Strikeout = ParseBoolean(value)
            End Set
        End Property
        Private Shared Function ParseBoolean(value As String) As DefaultableBoolean
            If String.IsNullOrEmpty(value) Then Return DefaultableBoolean.Default
            Return CType([Enum].Parse(GetType(DefaultableBoolean), value, True), DefaultableBoolean)
        End Function
    End Class

    Public MustInherit Class AppearanceBase
        Inherits Infragistics.Shared.KeyedSubObjectBase
        ''' <summary>
        ''' None of these properties calls NotifyPropChange when set, so no SubObjectPropChanged
        ''' handler hears of a change. Infragistics appearances notify their owners when a property
        ''' changes.
        ''' </summary>
        Public Overridable Property BackColor As Color
        Public Overridable Property BackColor2 As Color
        Public Overridable Property ForeColor As Color
        Public Overridable Property BorderColor As Color
        Public Overridable Property BorderColor2 As Color
        Public Overridable Property BorderColor3DBase As Color
        Public Overridable Property BackColorDisabled As Color
        Public Overridable Property BackColorDisabled2 As Color
        Public Overridable Property ForeColorDisabled As Color
        Public Overridable Property BackGradientStyle As GradientStyle
        Public Overridable Property BackGradientAlignment As Integer
        Public Overridable Property BackHatchStyle As BackHatchStyle
        Public Overridable Property BackColorAlpha As Alpha
        Public Overridable Property BorderAlpha As Alpha
        Public Overridable Property AlphaLevel As Short
        Public Overridable Property ImageAlpha As Alpha
        Public Overridable Property ForegroundAlpha As Alpha
        Public Overridable Property ThemedElementAlpha As Alpha
        Public Overridable Property Image As Object
        Public Overridable Property ImageBackground As Image
        Public Overridable Property ImageBackgroundAlpha As Alpha
        Public Overridable Property ImageBackgroundStyle As ImageBackgroundStyle
        Public Overridable Property ImageBackgroundStretchMargins As Insets
        Public Overridable Property ImageHAlign As HAlign
        Public Overridable Property ImageVAlign As VAlign
        Public Overridable Property TextHAlign As HAlign
        Public Overridable Property TextVAlign As VAlign
        Public Overridable Property TextTrimming As TextTrimming
        Public Overridable Property Cursor As Cursor
        Public Overridable Property FontData As New FontData()

        ''' <summary>
        ''' ResetTo copies only some properties from a fresh appearance. The alpha values, hatch
        ''' style, gradient alignment, BackColorDisabled2, image background style and margins,
        ''' trimming and cursor keep their values. Infragistics's Reset returns every property to
        ''' its default.
        ''' </summary>
        Public Overridable Sub Reset()
            Dim fresh As New Appearance()
            ResetTo(fresh)
        End Sub

        Protected Sub ResetTo(source As AppearanceBase)
            BackColor = source.BackColor : BackColor2 = source.BackColor2 : ForeColor = source.ForeColor
            BorderColor = source.BorderColor : BorderColor2 = source.BorderColor2 : BorderColor3DBase = source.BorderColor3DBase
            BackGradientStyle = source.BackGradientStyle : Image = source.Image : ImageBackground = source.ImageBackground
            TextHAlign = source.TextHAlign : TextVAlign = source.TextVAlign : ImageHAlign = source.ImageHAlign : ImageVAlign = source.ImageVAlign
            BackColorDisabled = source.BackColorDisabled : ForeColorDisabled = source.ForeColorDisabled
            FontData = New FontData()
        End Sub
        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString()
            End Get
            Set(value As String)
                TextHAlign = CType([Enum].Parse(GetType(HAlign), value, True), HAlign)
            End Set
        End Property
        Public Property TextVAlignAsString As String
            Get
                Return TextVAlign.ToString()
            End Get
            Set(value As String)
                TextVAlign = CType([Enum].Parse(GetType(VAlign), value, True), VAlign)
            End Set
        End Property
        Public Property ImageHAlignAsString As String
            Get
                Return ImageHAlign.ToString()
            End Get
            Set(value As String)
                ImageHAlign = CType([Enum].Parse(GetType(HAlign), value, True), HAlign)
            End Set
        End Property
        Public Property ImageVAlignAsString As String
            Get
                Return ImageVAlign.ToString()
            End Get
            Set(value As String)
                ImageVAlign = CType([Enum].Parse(GetType(VAlign), value, True), VAlign)
            End Set
        End Property
    End Class

    Public Enum Alpha
        [Default]
        UseAlphaLevel
        Opaque
        Transparent
    End Enum

    Public Class Insets
        Public Sub New()
        End Sub
        Public Sub New(left As Integer, top As Integer, right As Integer, bottom As Integer)
            Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Right As Integer
        Public Property Bottom As Integer
    End Class

    ''' <summary>The colours, font, alignment and image something is drawn with.</summary>
    Public Class Appearance
        Inherits AppearanceBase
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public Function Clone() As Appearance
            Dim a = DirectCast(MemberwiseClone(), Appearance)
            a.FontData = New FontData() With {.Name = FontData.Name, .SizeInPoints = FontData.SizeInPoints, .Bold = FontData.Bold, .Italic = FontData.Italic, .Underline = FontData.Underline, .Strikeout = FontData.Strikeout}
            Return a
        End Function

        ''' <summary>Applies the colours and font set here to a Windows Forms control.</summary>
        Friend Sub ApplyTo(c As Control)
            If c Is Nothing Then Return
            If Not BackColor.IsEmpty AndAlso BackColor.A = 255 Then c.BackColor = BackColor
            If Not ForeColor.IsEmpty Then c.ForeColor = ForeColor
            If FontData IsNot Nothing Then c.Font = FontData.ToFont(c.Font)
        End Sub
    End Class

    Public Class AppearancesCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase(Of AppearanceBase)
        Public Overloads Function Add(key As String) As Appearance
            Dim a As New Appearance(key)
            MyBase.Add(a)
            Return a
        End Function
    End Class

    ''' <summary>The appearance holder of a component (Appearance property plus keyed appearances).</summary>
    Public Class AppearanceHolder
        Public Property Appearance As AppearanceBase = New Appearance()
    End Class

    Public NotInheritable Class Office2007ColorTable
        Private Sub New()
        End Sub
        Public NotInheritable Class Colors
            Private Sub New()
            End Sub
            ''' <summary>
            ''' A fixed system colour here. In Infragistics it follows the current Office 2007
            ''' colour scheme.
            ''' </summary>
            Public Shared ReadOnly Property StatusBarForeColor As Color = SystemColors.ControlText
        End Class
    End Class
#End Region

#Region "Value lists"
    Public Interface IValueList
        Function GetValue(text As String, ByRef index As Integer) As Object
        Function GetText(dataValue As Object, ByRef index As Integer) As String
    End Interface

    ''' <summary>One entry of a value list: a data value and the text shown for it.</summary>
    Public Class ValueListItem
        Inherits Infragistics.Shared.SubObjectBase
        Public Sub New()
        End Sub
        Public Sub New(dataValue As Object)
            Me.DataValue = dataValue
        End Sub
        Public Sub New(dataValue As Object, displayText As String)
            Me.DataValue = dataValue
            Me.DisplayText = displayText
        End Sub
        Public Property DataValue As Object
        Private m_DisplayText As String
        Public Property DisplayText As String
            Get
                If m_DisplayText Is Nothing AndAlso DataValue IsNot Nothing Then Return DataValue.ToString()
                Return m_DisplayText
            End Get
            Set(value As String)
                m_DisplayText = value
            End Set
        End Property
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property ListObject As Object
        Public Property Index As Integer
        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    Public Class ValueListItemsCollection
        Inherits System.Collections.ObjectModel.Collection(Of ValueListItem)
        Public Overloads Function Add(dataValue As Object) As ValueListItem
            Dim i As New ValueListItem(dataValue)
            MyBase.Add(i)
            Return i
        End Function
        Public Overloads Function Add(dataValue As Object, displayText As String) As ValueListItem
            Dim i As New ValueListItem(dataValue, displayText)
            MyBase.Add(i)
            Return i
        End Function
        Public Sub AddRange(items As ValueListItem())
            For Each i In items
                MyBase.Add(i)
            Next
        End Sub
        Public ReadOnly Property All As Object()
            Get
                Return Me.Cast(Of Object).ToArray()
            End Get
        End Property
        Public Function ValueListItemFromValue(value As Object) As ValueListItem
            Return Me.FirstOrDefault(Function(i) Object.Equals(i.DataValue, value))
        End Function
        Friend Changed As Action
        Protected Overrides Sub InsertItem(index As Integer, item As ValueListItem)
            MyBase.InsertItem(index, item)
            For n = 0 To Count - 1 : Me(n).Index = n : Next
            Changed?.Invoke()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Changed?.Invoke()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed?.Invoke()
        End Sub
        ' True when an item holds the value as its data value or shows it as its text.
        Public Overloads Function Contains(value As Object) As Boolean
            Return Me.Any(Function(i) Object.Equals(i.DataValue, value) OrElse (TypeOf value Is String AndAlso String.Equals(i.DisplayText, CStr(value))))
        End Function
    End Class

    Public Class ValueList
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements IValueList
        Public Sub New()
        End Sub
        Public Sub New(key As String)
            Me.Key = key
        End Sub
        Public ReadOnly Property ValueListItems As New ValueListItemsCollection()
        ''' <summary>
        ''' Only stored: setting it does not reorder ValueListItems, while Infragistics shows the
        ''' items sorted by this style.
        ''' </summary>
        Public Property SortStyle As ValueListSortStyle
        Public Property DisplayStyle As ValueListDisplayStyle
        Public Property MaxDropDownItems As Integer = 8
        Public Property SelectedIndex As Integer = -1
        Public Property Appearance As AppearanceBase = New Appearance()
        Public Property SelectedItem As ValueListItem
            Get
                If SelectedIndex < 0 OrElse SelectedIndex >= ValueListItems.Count Then Return Nothing
                Return ValueListItems(SelectedIndex)
            End Get
            Set(value As ValueListItem)
                SelectedIndex = If(value Is Nothing, -1, ValueListItems.IndexOf(value))
            End Set
        End Property
        ' The data value of the item showing the text (index -1 and Nothing when none does).
        Public Function GetValue(text As String, ByRef index As Integer) As Object Implements IValueList.GetValue
            index = FindStringExact(text)
            Return If(index < 0, Nothing, ValueListItems(index).DataValue)
        End Function
        ' The text of the item holding the data value (index -1 and Nothing when none does).
        Public Function GetText(dataValue As Object, ByRef index As Integer) As String
            Dim item = ValueListItems.ValueListItemFromValue(dataValue)
            index = If(item Is Nothing, -1, ValueListItems.IndexOf(item))
            Return If(item Is Nothing, Nothing, item.DisplayText)
        End Function
        Private Function GetText1(dataValue As Object, ByRef index As Integer) As String Implements IValueList.GetText
            Return GetText(dataValue, index)
        End Function
        Public Function FindByDataValue(value As Object) As ValueListItem
            Return ValueListItems.ValueListItemFromValue(value)
        End Function
        Public Function FindString(text As String) As Integer
            For i = 0 To ValueListItems.Count - 1
                If ValueListItems(i).DisplayText IsNot Nothing AndAlso ValueListItems(i).DisplayText.StartsWith(text, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
        Public Function FindStringExact(text As String) As Integer
            For i = 0 To ValueListItems.Count - 1
                If String.Equals(ValueListItems(i).DisplayText, text, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function
    End Class

    Public Enum ValueListSortStyle
        None
        Ascending
        Descending
    End Enum
    Public Enum ValueListDisplayStyle
        [Default]
        DisplayText
        DataValue
        Picture
        DisplayTextAndPicture
    End Enum
#End Region

#Region "UI elements and filters"
    ''' <summary>A rectangle of a control's surface; the controls of this stand-in draw with
    ''' Windows Forms and make elements only for the filters that ask for them.</summary>
    Public Class UIElement
        Implements IDisposable
        Public Sub New()
        End Sub
        Public Sub New(parent As UIElement)
            Me.Parent = parent
        End Sub
        Public Property Parent As UIElement
        Public Property Rect As Rectangle
        Public Property RectInsideBorders As Rectangle
        Public ReadOnly Property ChildElements As New UIElementsCollection()
        Public Overridable Property Control As Control
        Public Property Enabled As Boolean = True
        Public Property Text As String
        ''' <summary>
        ''' Always False here, since Dispose does nothing and nothing sets it. Infragistics reports
        ''' True once the element has been disposed.
        ''' </summary>
        Public Overridable ReadOnly Property IsDisposed As Boolean
        Public Property PrimaryContext As Object
        Protected m_Contexts As New List(Of Object)

        Public Function GetContext(type As Type) As Object
            Return GetContext(type, True)
        End Function
        Public Function GetContext(type As Type, checkParentElementContexts As Boolean) As Object
            Dim e As UIElement = Me
            While e IsNot Nothing
                If e.PrimaryContext IsNot Nothing AndAlso (type Is Nothing OrElse type.IsInstanceOfType(e.PrimaryContext)) Then Return e.PrimaryContext
                For Each c In e.m_Contexts
                    If type Is Nothing OrElse type.IsInstanceOfType(c) Then Return c
                Next
                If Not checkParentElementContexts Then Exit While
                e = e.Parent
            End While
            Return Nothing
        End Function
        Public Function GetContext() As Object
            Return GetContext(Nothing, False)
        End Function

        Public Function GetAncestor(type As Type) As UIElement
            Dim e = Parent
            While e IsNot Nothing
                If type.IsInstanceOfType(e) Then Return e
                e = e.Parent
            End While
            Return Nothing
        End Function

        Public Function GetDescendant(type As Type) As UIElement
            For Each c In ChildElements
                If type.IsInstanceOfType(c) Then Return c
                Dim d = c.GetDescendant(type)
                If d IsNot Nothing Then Return d
            Next
            Return Nothing
        End Function

        Public Function ElementFromPoint(point As Point) As UIElement
            If Not Rect.Contains(point) Then Return Nothing
            For Each c In ChildElements
                Dim d = c.ElementFromPoint(point)
                If d IsNot Nothing Then Return d
            Next
            Return Me
        End Function

        Public Sub Invalidate()
            If Control IsNot Nothing Then Control.Invalidate(Rect)
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub
        Public Property LastElementEntered As UIElement
        Public Event ElementClick As EventHandler(Of UIElementEventArgs)
        Protected Sub OnElementClick()
            RaiseEvent ElementClick(Me, New UIElementEventArgs(Me))
        End Sub
        Protected Overridable Sub PositionChildElements()
        End Sub
        Protected Overridable Function OnMouseDown(e As MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Return False
        End Function
        Protected Overridable Function OnMouseUp(e As MouseEventArgs) As Boolean
            Return False
        End Function
        Public Sub DirtyChildElements(dirty As Boolean)
            If dirty Then
                ChildElements.Clear()
                PositionChildElements()
            End If
        End Sub
        Public ReadOnly Property CurrentMousePosition As Point
            Get
                Return If(Control Is Nothing, System.Windows.Forms.Control.MousePosition, Control.PointToClient(System.Windows.Forms.Control.MousePosition))
            End Get
        End Property
    End Class

    Public Class UIElementsCollection
        Inherits List(Of UIElement)
    End Class

    Public Class ImageUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement, image As Image)
            MyBase.New(parent)
            Me.Image = image
        End Sub
        Public Property Image As Image
    End Class

    Public Class TextUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement, text As String)
            MyBase.New(parent)
            Me.Text = text
        End Sub
        Public Property TextVAlign As VAlign
        Public Property TextHAlign As HAlign
    End Class

    Public Class EmbeddableUIElementBase
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
        Public Property Owner As EmbeddableEditorOwnerBase
        Public Property OwnerContext As Object
        Public Property Editor As EmbeddableEditorBase
    End Class

    Public Class UIElementEventArgs
        Inherits EventArgs
        Public Sub New(element As UIElement)
            Me.Element = element
        End Sub
        Public ReadOnly Property Element As UIElement
    End Class

    ''' <summary>What a draw filter is given to draw with.</summary>
    Public Class UIElementDrawParams
        Public Sub New(element As UIElement, graphics As Graphics)
            Me.Element = element
            Me.Graphics = graphics
        End Sub
        Public ReadOnly Property Element As UIElement
        Public ReadOnly Property Graphics As Graphics
        Public Property AppearanceData As New Appearance()
        Public Property ElementDrawingRect As Rectangle
        Public Property InvalidRect As Rectangle
        Public Property DrawPhase As DrawPhase
        ''' <summary>
        ''' Both arguments are ignored. It always draws a one-pixel solid rectangle around the whole
        ''' Element.Rect, not ElementDrawingRect. Infragistics draws the given border style on the
        ''' given sides only.
        ''' </summary>
        Public Sub DrawBorders(borderStyle As UIElementBorderStyle, sides As Border3DSide)
            Using p As New Pen(If(AppearanceData.BorderColor.IsEmpty, SystemColors.ControlDark, AppearanceData.BorderColor))
                Dim r = Element.Rect
                Graphics.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
            End Using
        End Sub
        ''' <summary>
        ''' Fills with BackColor alone. BackColor2, BackGradientStyle and the alpha settings are
        ''' ignored, whereas Infragistics draws the gradient and alpha blending the appearance asks
        ''' for.
        ''' </summary>
        Public Sub DrawBackColor(rect As Rectangle)
            Using b As New SolidBrush(AppearanceData.BackColor)
                Graphics.FillRectangle(b, rect)
            End Using
        End Sub
    End Class

    Public Interface IUIElementDrawFilter
        Function GetPhasesToFilter(ByRef drawParams As UIElementDrawParams) As DrawPhase
        Function DrawElement(drawPhase As DrawPhase, ByRef drawParams As UIElementDrawParams) As Boolean
    End Interface

    Public Interface IUIElementCreationFilter
        Sub AfterCreateChildElements(parent As UIElement)
        Function BeforeCreateChildElements(parent As UIElement) As Boolean
    End Interface

    Public Class PropertyChangedEventArgs
        Inherits EventArgs
        Public Sub New(changeInfo As PropChangeInfo)
            Me.ChangeInfo = changeInfo
        End Sub
        Public ReadOnly Property ChangeInfo As PropChangeInfo
    End Class

    Public Class PropChangeInfo
        Public Sub New(source As Object, propId As Object, trigger As PropChangeInfo)
            Me.Source = source : Me.PropId = propId : Me.Trigger = trigger
        End Sub
        Public ReadOnly Property Source As Object
        Public ReadOnly Property PropId As Object
        Public ReadOnly Property Trigger As PropChangeInfo
        Public Function FindPropId(propId As Object) As PropChangeInfo
            Dim p = Me
            While p IsNot Nothing
                If Object.Equals(p.PropId, propId) Then Return p
                p = p.Trigger
            End While
            Return Nothing
        End Function
    End Class
#End Region

#Region "Embeddable editors"
    ''' <summary>The owner of an embeddable editor: where the editor gets its value list and settings.</summary>
    Public MustInherit Class EmbeddableEditorOwnerBase
        Public Overridable Function GetValueList(ownerContext As Object) As IValueList
            Return Nothing
        End Function
        Public Overridable Function GetValue(ownerContext As Object) As Object
            Return Nothing
        End Function
        Public Overridable Function GetEditorText(ownerContext As Object) As String
            Return Nothing
        End Function
        Public Overridable Function GetDataType(ownerContext As Object) As Type
            Return GetType(String)
        End Function
        Public Overridable Function IsEnabled(ownerContext As Object) As Boolean
            Return True
        End Function
        Public Overridable Function GetControl(ownerContext As Object) As Control
            Return Nothing
        End Function
        Public Overridable ReadOnly Property DesignMode As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overridable Function GetEditor(ownerContext As Object) As EmbeddableEditorBase
            Return Nothing
        End Function
        Public Overridable Function GetEditorElement(ownerContext As Object) As EmbeddableUIElementBase
            Return Nothing
        End Function
    End Class

    Public Class DefaultEditorOwner
        Inherits EmbeddableEditorOwnerBase
    End Class

    Public Class EditorDataFilterConvertArgs
        Inherits EventArgs
        Public Property Value As Object
        Public Property Direction As ConversionDirection
        Public Property Handled As Boolean
        Public Property IsValid As Boolean = True
    End Class

    Public Interface IEditorDataFilter
        Function Convert(args As EditorDataFilterConvertArgs) As Object
    End Interface

    ''' <summary>An editor that edits a value inside another control (a cell, an appointment).</summary>
    Public Class BeforeExitEditModeEventArgs
        Inherits CancelEventArgs
        Public Sub New(forceExit As Boolean, applyChanges As Boolean)
            Me.ForceExit = forceExit : Me.ApplyChanges = applyChanges
        End Sub
        Public ReadOnly Property ForceExit As Boolean
        Public Property ApplyChanges As Boolean
    End Class
    Public Delegate Sub BeforeExitEditModeEventHandler(sender As Object, e As BeforeExitEditModeEventArgs)

    Public MustInherit Class EmbeddableEditorBase
        Inherits Component
        Private m_Disposed As Boolean
        Public Sub New()
        End Sub
        ''' <summary>True once the editor has been disposed.</summary>
        Public Shadows ReadOnly Property Disposed As Boolean
            Get
                Return m_Disposed
            End Get
        End Property
        Protected Overrides Sub Dispose(disposing As Boolean)
            m_Disposed = True
            MyBase.Dispose(disposing)
        End Sub
        Public Sub New(owner As EmbeddableEditorOwnerBase)
            Me.DefaultOwner = owner
        End Sub
        Public Property DefaultOwner As EmbeddableEditorOwnerBase
        Public Overridable ReadOnly Property Owner As EmbeddableEditorOwnerBase
            Get
                Return DefaultOwner
            End Get
        End Property
        ''' <summary>
        ''' Only stored: no member here calls Convert on it. Infragistics editors pass values
        ''' through the data filter when converting between owner, editor and display.
        ''' </summary>
        Public Property DataFilter As IEditorDataFilter
        Public Property ButtonStyle As UIElementButtonStyle
        Private m_Value As Object
        Public Overridable Property Value As Object
            Get
                Return m_Value
            End Get
            Set(value As Object)
                If Object.Equals(m_Value, value) Then Return
                m_Value = value
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property
        ''' <summary>
        ''' The setter stores the text itself as Value, so Value becomes a String whatever the
        ''' owner's data type. Infragistics converts the edit text to the owner's data type.
        ''' </summary>
        Public Overridable Property CurrentEditText As String
            Get
                Return If(m_Value Is Nothing, String.Empty, m_Value.ToString())
            End Get
            Set(value As String)
                Me.Value = value
            End Set
        End Property
        Public Property IsInEditMode As Boolean
        ''' <summary>
        ''' Always True in this stub. Infragistics reports whether the current edit text can be
        ''' turned into a valid value of the owner's data type.
        ''' </summary>
        Public Overridable ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Neither the applyChanges argument nor e.ApplyChanges is used, so a False never discards
        ''' the edited value as it does in Infragistics. The events are raised even when
        ''' IsInEditMode is already False.
        ''' </summary>
        Public Overridable Function ExitEditMode(forceExit As Boolean, applyChanges As Boolean) As Boolean
            Dim e As New BeforeExitEditModeEventArgs(forceExit, applyChanges)
            RaiseEvent BeforeExitEditMode(Me, e)
            If e.Cancel AndAlso Not forceExit Then Return False
            IsInEditMode = False
            OnAfterExitEditMode()
            Return True
        End Function
        Protected Overridable Sub OnAfterExitEditMode()
            RaiseEvent AfterExitEditMode(Me, EventArgs.Empty)
        End Sub
        Public Event ValueChanged As EventHandler
        ''' <summary>
        ''' No member here raises BeforeEnterEditMode, AfterEnterEditMode, KeyDown or KeyPress, and
        ''' nothing sets IsInEditMode to True. Infragistics raises these events as the editor enters
        ''' edit mode and gets keystrokes.
        ''' </summary>
        Public Event BeforeEnterEditMode As CancelEventHandler
        Public Event AfterEnterEditMode As EventHandler
        Public Event BeforeExitEditMode As BeforeExitEditModeEventHandler
        Public Event AfterExitEditMode As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyPress As KeyPressEventHandler
        Protected Sub OnValueChanged()
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class EditorWithText
        Inherits EmbeddableEditorBase
        Public Sub New()
        End Sub
        Public Sub New(owner As EmbeddableEditorOwnerBase)
            MyBase.New(owner)
        End Sub
        Public Property SelectionStart As Integer
            Get
                Return SelectionStartInternal
            End Get
            Set(value As Integer)
                SelectionStartInternal = value
            End Set
        End Property
        Public Property SelectionLength As Integer
            Get
                Return SelectionLengthInternal
            End Get
            Set(value As Integer)
                SelectionLengthInternal = value
            End Set
        End Property
        Public Property SelectedText As String
            Get
                Return SelectedTextInternal
            End Get
            Set(value As String)
                SelectedTextInternal = value
            End Set
        End Property
        Private m_SelectionStart As Integer
        Private m_SelectionLength As Integer
        Protected Overridable Property SelectionStartInternal As Integer
            Get
                Return m_SelectionStart
            End Get
            Set(value As Integer)
                m_SelectionStart = value
            End Set
        End Property
        Protected Overridable Property SelectionLengthInternal As Integer
            Get
                Return m_SelectionLength
            End Get
            Set(value As Integer)
                m_SelectionLength = value
            End Set
        End Property
        Protected Overridable Property SelectedTextInternal As String
            Get
                Dim s = CurrentEditText
                Dim start = Math.Min(Math.Max(0, m_SelectionStart), s.Length)
                Return s.Substring(start, Math.Min(Math.Max(0, m_SelectionLength), s.Length - start))
            End Get
            Set(value As String)
                Dim s = CurrentEditText
                Dim start = Math.Min(Math.Max(0, m_SelectionStart), s.Length)
                Dim len = Math.Min(Math.Max(0, m_SelectionLength), s.Length - start)
                CurrentEditText = s.Substring(0, start) & value & s.Substring(start + len)
                m_SelectionLength = If(value, String.Empty).Length
            End Set
        End Property
        Protected Overridable ReadOnly Property HasOwnDefaultContextMenu As Boolean
            Get
                Return False
            End Get
        End Property
        Public Sub SelectAll()
            SelectionStart = 0
            SelectionLength = CurrentEditText.Length
        End Sub
        Private m_TextBox As TextBox
        ''' <summary>The text box that edits the text; its text is the editor's edit text.</summary>
        Public ReadOnly Property TextBox As TextBox
            Get
                If m_TextBox Is Nothing Then
                    m_TextBox = New TextBox() With {.Text = CurrentEditText}
                    AddHandler m_TextBox.TextChanged, Sub() CurrentEditText = m_TextBox.Text
                End If
                Return m_TextBox
            End Get
        End Property
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso m_TextBox IsNot Nothing Then m_TextBox.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>The element of a text editor.</summary>
    Public Class EditorWithTextUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    ''' <summary>The element of a combo editor (its text area and drop down button are children).</summary>
    Public Class EditorWithComboUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    Public Class EditorWithComboDropDownButtonUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

    ''' <summary>A control that selects items (for instance the days of a day view).</summary>
    Public Interface ISelectionManager
        Sub SelectItem(item As Infragistics.Shared.ISelectableItem, clearExistingSelection As Boolean)
    End Interface

    Public Class EditorWithCombo
        Inherits EditorWithText
        Public Sub New()
        End Sub
        Public Sub New(owner As EmbeddableEditorOwnerBase)
            MyBase.New(owner)
        End Sub
        Public Property DropDownStyle As DropDownStyle
        Public Property ButtonDisplayStyle As ButtonDisplayStyle
        Public Property SelectedIndex As Integer = -1
        Public Property IsDroppedDown As Boolean
        ''' <summary>
        ''' Only sets IsDroppedDown; no list is shown. Infragistics opens the drop-down list of the
        ''' owner's value list. SelectedIndex is likewise just stored, with no link to any value
        ''' list or to Value.
        ''' </summary>
        Public Overridable Function DropDown() As Boolean
            IsDroppedDown = True
            Return True
        End Function
        Public Overridable Sub CloseUp()
            IsDroppedDown = False
        End Sub
    End Class
#End Region

End Namespace

Namespace Infragistics.Win.Layout
    Public Enum GridBagLayoutAllowMoving
        [Default]
        None
        NotAllowed
        AllowAll
        AllowMoveAll
    End Enum
End Namespace

Namespace Infragistics.Win
    Public Class CheckBoxUIElement
        Inherits UIElement
        Public Sub New(parent As UIElement)
            MyBase.New(parent)
        End Sub
        Public Property CheckState As CheckState
    End Class
End Namespace
