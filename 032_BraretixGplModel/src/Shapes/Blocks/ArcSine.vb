' Defines nine math blocks. Eight of them take one numeric input and give one numeric output:
' inverse sine, inverse cosine, inverse tangent, tangent, log, natural log, cosine and sine. Power
' takes two numeric inputs, a base and an exponent. Each class returns a fixed name, an image key
' for Shape.GetBlockImage, and the Math category. Both constructors of each class build ports
' through the same private CreatePorts, so new and deserialized blocks have identical port lists.
' Clone builds a new instance of the same class and then calls CopyShapeProperties to move this
' shape's settings onto it.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Info.DeviceCorrection
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks
    ''' <summary>
    ''' Every class in this file carries the same SinglePlatformRequirement("AdvancedMath")
    ''' attribute; only the ContextualHelp number changes from class to class.
    ''' </summary>
    <Serializable()> <SinglePlatformRequirement("AdvancedMath")> <ContextualHelp(562)> _
  Public Class ArcSine
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' A fixed string returned for every instance and not derived from the class name,
                ' so "Inverse Sine" and ArcSine can change independently.
                Return "Inverse Sine"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            ' The key passed to GetBlockImage matches the class name here; Log is the one class
            ' where the key and the name differ.
            Return Shape.GetBlockImage("ArcSine")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                ' All nine blocks in this file report BlockCategory.Math.
                Return BlockCategory.Math
            End Get
        End Property

        Public Sub New()
            ' No Width is set here, so ArcSine keeps the inherited default width, unlike
            ' ArcCosine, ArcTangent and Power, which set 108.
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' The base constructor runs first and restores the serialized shape state; ports are
            ' then added exactly as in New().
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' Port names act as lookup keys in the port collections (other blocks fetch ports with
            ' OutputPorts("Output")), so renaming one changes every lookup by that name.
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            ' New ArcSine runs the default constructor, so the copy owns fresh ports of its own
            ' rather than sharing this block's ports.
            Dim clon As New ArcSine
            CopyShapeProperties(clon)
            Return clon
        End Function
    End Class

    <Serializable()> <SinglePlatformRequirement("AdvancedMath")> <ContextualHelp(671)> _
    Public Class ArcCosine
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Inverse Cosine"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("ArcCosine")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Math
            End Get
        End Property

        Public Sub New()
            CreatePorts()
            ' Only a newly created block gets Width 108; the deserialization constructor below
            ' sets no width and leaves it to the base constructor.
            Me.Width = 108
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim clon As New ArcCosine
            CopyShapeProperties(clon)
            Return clon
        End Function
    End Class


    <Serializable()> <SinglePlatformRequirement("AdvancedMath")> <ContextualHelp(561)> _
    Public Class ArcTangent
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Inverse Tangent"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("ArcTangent")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Math
            End Get
        End Property


        Public Sub New()
            CreatePorts()
            ' As with ArcCosine, the 108 width applies only on fresh creation, not on
            ' deserialization.
            Me.Width = 108
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim clon As New ArcTangent
            CopyShapeProperties(clon)
            Return clon
        End Function
    End Class

    <Serializable()> <SinglePlatformRequirement("AdvancedMath")> <ContextualHelp(618)> _
    Public Class Tangent
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Tangent"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("Tangent")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Math
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim clon As New Tangent
            CopyShapeProperties(clon)
            Return clon
        End Function
    End Class

    <Serializable()> <SinglePlatformRequirement("AdvancedMath")> <ContextualHelp(621)> _
    Public Class Log
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Log"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            ' The image key "Log10" differs from both the class name Log and its ProgrammaticName
            ' "Log".
            Return Shape.GetBlockImage("Log10")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Math
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim clon As New Log
            CopyShapeProperties(clon)
            Return clon
        End Function
    End Class

    <Serializable()> <SinglePlatformRequirement("AdvancedMath")> <ContextualHelp(628)> _
    Public Class NaturalLog
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' The short name "Ln" is returned instead of the class name NaturalLog.
                Return "Ln"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("LogNatural")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Math
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim clon As New NaturalLog()
            CopyShapeProperties(clon)
            Return clon
        End Function
    End Class

    <Serializable()> <SinglePlatformRequirement("AdvancedMath")> <ContextualHelp(657)> _
    Public Class Cosine
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Cosine"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("Cosine")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Math
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim clon As New Cosine
            CopyShapeProperties(clon)
            Return clon
        End Function
    End Class

    <Serializable()> <SinglePlatformRequirement("AdvancedMath")> <ContextualHelp(615)> _
    Public Class Sine
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Sine"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("Sine")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Math
            End Get
        End Property

        Public Sub New()
            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            Dim clon As New Sine
            CopyShapeProperties(clon)
            Return clon
        End Function
    End Class

    <Serializable()> <SinglePlatformRequirement("AdvancedMath")> <ContextualHelp(632)> _
    Public Class Power
        Inherits Block

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Power"
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return Shape.GetBlockImage("Power")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.Math
            End Get
        End Property

        Public Sub New()
            CreatePorts()
            ' Power is widened to 108 at creation, like the inverse cosine and inverse tangent
            ' blocks.
            Me.Width = 108
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

        Private Sub CreatePorts()
            ' Input is added before Exponent, so it sits first in InputPorts; code that reads
            ' ports by position depends on this order.
            Me.InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 2))
            Me.InputPorts.Add(New InputPort(Me, "Exponent", PortType.Numeric, True, 1))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
        End Sub

        Public Overrides Function Clone() As Shape
            ' The default constructor gives the copy its own Input, Exponent and Output ports
            ' before the properties are copied.
            Dim clon As New Power

            CopyShapeProperties(clon)

            Return clon
        End Function
    End Class

End Namespace
