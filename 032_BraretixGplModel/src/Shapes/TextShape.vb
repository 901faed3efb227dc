' Defines a text block shape whose settings are all held in the inherited Properties collection,
' each under a string key. CreateProperties registers one typed entry per key with its starting
' values. Each public property is a typed wrapper over the entry returned by a hidden companion
' accessor of the same name plus "Property". Component-model attributes and the private
' ShouldSerialize/Reset pairs shape how a property grid shows, bolds and resets these values.
' Clone builds a fresh instance and lets the base class copy state into it, and a serialization
' constructor rebuilds instances from a serialized stream.
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Shapes
''' <summary>
''' DefaultProperty makes Text the property a property grid selects first, and Serializable goes
''' with the serialization constructor further down.
''' </summary>
<Serializable()> <System.ComponentModel.DefaultProperty("Text")> <ContextualHelp(181)> _
Public Class TextShape
    Inherits Shape

#Region "Properties"

    ''' <summary>
    ''' Hidden from the property grid; reads and writes pass straight through to the base Name.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property Name() As String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property

    <DCDescription("TextShape_CornerStyle_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <System.ComponentModel.DefaultValue(GetType(CornerStyle), "Square")> _
    Public Property CornerStyle As CornerStyle
        Get
            ' The entry stores an integer, and this cast maps it onto the CornerStyle enum without
            ' checking that the number is a defined member.
            Return CType(CornerStyleProperty.Value, CornerStyle)
        End Get
        Set(value As CornerStyle)
            CornerStyleProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CornerStyleProperty() As IntegerProperty
        Get
            ' The key must match the one registered in CreateProperties, and the entry must be of
            ' the class cast to here, otherwise the CType throws; every companion accessor in this
            ' class follows the same rule.
            Return CType(Properties("CornerStyle"), IntegerProperty)
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the grid; the DefaultValue of "Text" matches the initial value registered in
    ''' CreateProperties.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DefaultValue("Text")> _
    Public Property Text() As String
        Get
            Return CType(TextProperty.Value, String)
        End Get
        Set(ByVal value As String)
            TextProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property TextProperty() As StringProperty
        Get
            Return CType(Properties("Text"), StringProperty)
        End Get
    End Property

    <DCDescription("TextShape_Alignment_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <System.ComponentModel.DefaultValue(GetType(HorizontalAlignment), "Left")> _
    Public Property Alignment() As HorizontalAlignment
        Get
            ' Stored as an integer; the 0 registered in CreateProperties is
            ' HorizontalAlignment.Left, which agrees with the DefaultValue attribute.
            Return CType(AlignmentProperty.Value, HorizontalAlignment)
        End Get
        Set(ByVal value As HorizontalAlignment)
            AlignmentProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property AlignmentProperty() As IntegerProperty
        Get
            Return CType(Properties("Alignment"), IntegerProperty)
        End Get
    End Property

    <DCDescription("TextShape_BorderWidth_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <System.ComponentModel.DefaultValue(1)> _
    Public Property BorderWidth() As Integer
        Get
            Return CInt(BorderWidthProperty.Value)
        End Get
        Set(ByVal value As Integer)
            ' Accepts 1 through 10 inclusive, so 0 or 11 throws while 1 and 10 pass; the check
            ' only guards this setter, and writing BorderWidthProperty.Value directly skips it.
            If (value < 1) OrElse (value > 10) Then
                Throw New System.ArgumentException("The BorderWidth must be between 1 and 10.")
            End If
            BorderWidthProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BorderWidthProperty() As IntegerProperty
        Get
            Return CType(Properties("BorderWidth"), IntegerProperty)
        End Get
    End Property

    <DCDescription("TextShape_BorderVisible_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property BorderVisible() As Boolean
        Get
            Return CBool(BorderVisibleProperty.Value)
        End Get
        Set(ByVal value As Boolean)
            BorderVisibleProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BorderVisibleProperty() As BooleanProperty
        Get
            Return CType(Properties("BorderVisible"), BooleanProperty)
        End Get
    End Property

    <DCDescription("TextShape_ForeColor_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    Public Property ForeColor() As System.Drawing.Color
        Get
            ' The value is read as Object so a missing value is caught before the cast; returning
            ' Nothing from a Color getter yields the default Color, which is Color.Empty. The
            ' other three colour getters repeat this pattern.
            Dim tmp As Object = ForeColorProperty.Value
            If tmp Is Nothing Then
                Return Nothing
            End If
            Return CType(tmp, System.Drawing.Color)
        End Get
        Set(ByVal value As System.Drawing.Color)
            ForeColorProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ForeColorProperty() As ColorProperty
        Get
            Return CType(Properties("ForeColor"), ColorProperty)
        End Get
    End Property

    <DCDescription("TextShape_GradientColor_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    Public Property GradientColor() As System.Drawing.Color
        Get
            Dim tmp As Object = GradientColorProperty.Value
            If tmp Is Nothing Then
                Return Nothing
            End If
            Return CType(tmp, System.Drawing.Color)
        End Get
        Set(ByVal value As System.Drawing.Color)
            GradientColorProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property GradientColorProperty() As ColorProperty
        Get
            Return CType(Properties("GradientColor"), ColorProperty)
        End Get
    End Property

    <DCDescription("TextShape_BackColor_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    Public Property BackColor() As System.Drawing.Color
        Get
            Dim tmp As Object = BackColorProperty.Value
            If tmp Is Nothing Then
                Return Nothing
            End If
            Return CType(tmp, System.Drawing.Color)
        End Get
        Set(ByVal value As System.Drawing.Color)
            BackColorProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BackColorProperty() As ColorProperty
        Get
            Return CType(Properties("BackColor"), ColorProperty)
        End Get
    End Property

    <DCDescription("TextShape_BorderColor_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    Public Property BorderColor() As System.Drawing.Color
        Get
            Dim tmp As Object = BorderColorProperty.Value
            If tmp Is Nothing Then
                Return Nothing
            End If
            Return CType(tmp, System.Drawing.Color)
        End Get
        Set(ByVal value As System.Drawing.Color)
            BorderColorProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BorderColorProperty() As ColorProperty
        Get
            Return CType(Properties("BorderColor"), ColorProperty)
        End Get
    End Property

    <DCDescription("TextShape_Font_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <System.ComponentModel.TypeConverter(GetType(SimpleFontConverter))> _
    <System.ComponentModel.Editor(GetType(SimpleFontEditor), GetType(UITypeEditor))> _
    Public Property Font() As System.Drawing.Font
        Get
            Return CType(FontProperty.Value, System.Drawing.Font)
        End Get
        Set(ByVal value As System.Drawing.Font)
            FontProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property FontProperty() As FontProperty
        Get
            Return CType(Properties("Font"), FontProperty)
        End Get
    End Property

    <DCDescription("TextShape_BorderDashStyle_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <System.ComponentModel.DefaultValue(GetType(DashStyle), "Solid")> _
    Public Property BorderDashStyle() As DashStyle
        Get
            ' The 0 registered in CreateProperties is DashStyle.Solid, matching the DefaultValue
            ' attribute.
            Return CType(BorderDashStyleProperty.Value, DashStyle)
        End Get
        Set(ByVal value As DashStyle)
            BorderDashStyleProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BorderDashStyleProperty() As IntegerProperty
        Get
            Return CType(Properties("BorderDashStyle"), IntegerProperty)
        End Get
    End Property

    <DCDescription("TextShape_BackColorStyle_DescriptionAttribute")> _
    <DCCategory("General_CategoryAttribute_Design")> _
    <System.ComponentModel.DefaultValue(GetType(BackColorStyle), "0")> _
    Public Property BackColorStyle() As BackColorStyle
        Get
            ' The DefaultValue "0" is turned into the enum by the attribute, and it matches the 0
            ' registered for this key.
            Return CType(BackColorStyleProperty.Value, BackColorStyle)
        End Get
        Set(ByVal value As BackColorStyle)
            BackColorStyleProperty.Value = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property BackColorStyleProperty() As IntegerProperty
        Get
            Return CType(Properties("BackColorStyle"), IntegerProperty)
        End Get
    End Property

#End Region

    ' Overrides from Shape
    Public Overrides ReadOnly Property ProgrammaticName() As String
        Get
            ' Fixed name for this shape kind; the same "Text" key selects the block image below.
            Return "Text"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
        ' The toolbox image comes from the base class's block image lookup by the key "Text".
        Return GetBlockImage("Text")
    End Function

#Region "Balise"

    <DCDescription("TextShape_TextType_DescriptionAttribute")>
    <DCCategory("General_CategoryAttribute_Design")>
    <System.ComponentModel.DefaultValue(GetType(Boolean), "False")>
    Public Property UseRtf() As Boolean
        Get
            ' No companion accessor exists for this entry, so both accessors go to the collection
            ' by the key "UseRtf", which must stay in step with CreateProperties.
            Return CBool(Properties("UseRtf").Value)
        End Get
        Set(value As Boolean)
            Properties("UseRtf").Value = value
        End Set
    End Property

#End Region

#Region "Constructor"
    'Default constructor
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub CreateProperties()
        ' Every key used by an accessor above is registered here, so renaming either side alone
        ' breaks the cast in that accessor. The starting values line up with the DefaultValue
        ' attributes, for example Alignment 0 and BorderWidth 1.
        Properties.Add(New StringProperty("Text", "Text", "Text"))
        Properties.Add(New IntegerProperty("Alignment", 0, 0))
        Properties.Add(New BooleanProperty("BorderVisible", False))
        Properties.Add(New IntegerProperty("BorderWidth", 1))
        Properties.Add(New ColorProperty("BorderColor", Color.Black, Color.Black))
        Properties.Add(New ColorProperty("ForeColor", Color.Black, Color.Black))
        Properties.Add(New ColorProperty("BackColor", Color.Transparent, Color.Transparent))
        Properties.Add(New ColorProperty("GradientColor", Color.White, Color.White))
        ' Two separate Font objects are passed, so the two values never share one instance; the
        ' size of 7 is in points, the Font constructor's default unit.
        Properties.Add(New FontProperty("Font", New Drawing.Font("Arial", 7), New Drawing.Font("Arial", 7)))
        Properties.Add(New IntegerProperty("BorderDashStyle", 0, 0))
        Properties.Add(New IntegerProperty("BackColorStyle", 0, 0))
        Properties.Add(New IntegerProperty("CornerStyle", 1, 1))
        Properties.Add(New BooleanProperty("UseRtf", False))
    End Sub

    ''' <summary>
    ''' Called by runtime serialization to rebuild a shape; all restoring is left to the base
    ''' constructor, since this class declares no fields of its own.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

#Region "Public Methods"
    ' Clone
    Public Overrides Function Clone() As Shape
        ' The new shape first gets its own property set through the constructor, and then
        ' CopyShapeProperties, inherited from Shape, is asked to transfer this shape's state into
        ' it.
        Dim theShape As New Braretix.Gpl.Model.Shapes.TextShape()
        CopyShapeProperties(theShape)
        Return theShape

    End Function
#End Region

#Region "others "

    ''' <summary>
    ''' ShouldSerializeX and ResetX follow the component-model naming convention and are found by
    ''' reflection even though they are private: the grid shows the value in bold while
    ''' ShouldSerialize is true and enables Reset. Color equality also compares names, so
    ''' Color.Black differs from an unnamed colour with the same ARGB value.
    ''' </summary>
    Private Function ShouldSerializeBorderColor() As Boolean
        Return (BorderColorProperty.DefaultValue <> BorderColor)
    End Function

    Private Sub ResetBorderColor()
        ' Resetting goes through the public setter, so the same write path is used as for an edit
        ' in the grid.
        BorderColor = BorderColorProperty.DefaultValue
    End Sub

    Private Function ShouldSerializeBackColor() As Boolean
        Return (BackColorProperty.DefaultValue <> BackColor)
    End Function

    Private Sub ResetBackColor()
        BackColor = BackColorProperty.DefaultValue
    End Sub

    Private Function ShouldSerializeForeColor() As Boolean
        Return (ForeColorProperty.DefaultValue <> ForeColor)
    End Function

    Private Sub ResetForeColor()
        ForeColor = ForeColorProperty.DefaultValue
    End Sub

    Private Function ShouldSerializeGradientColor() As Boolean
        Return (GradientColorProperty.DefaultValue <> GradientColor)
    End Function

    Private Sub ResetGradientColor()
        GradientColor = GradientColorProperty.DefaultValue
    End Sub

    Private Function ShouldSerializeFont() As Boolean
        ' Object.Equals is used because Font is a class: it returns True for the same reference,
        ' False when either side is Nothing, and otherwise defers to Font.Equals.
        Return Not [Object].Equals(Font, FontProperty.DefaultValue)
    End Function

    Private Sub ResetFont()
        ' A clone is stored so that later changes to, or disposal of, the shape's font cannot
        ' reach the default instance.
        Font = CType(FontProperty.DefaultValue.Clone(), System.Drawing.Font)
    End Sub

#End Region

End Class
End Namespace
