' Defines a constant block that keeps its value in an integer property named Value and exposes it
' as a Single through SingleValue. It has one numeric output, and that port's format also serves
' as the IEnumeratedConstant format.
Imports System.ComponentModel

Namespace Shapes.Blocks

    <System.Serializable(), SinglePlatformRequirement("Debug")>
    Public Class InternalConstantEnum
        Inherits InternalConstant
        Implements IEnumeratedConstant

#Region " Private members "
#End Region

#Region " Public members "

        ''' <summary>
        ''' Forwards to the base unchanged; the override only adds Browsable(False), which hides
        ''' Name from the property grid.
        ''' </summary>
        <Browsable(False)>
        Public Overrides Property Name() As String
            Get
                Return MyBase.Name
            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "Internal Constant Enum"
            End Get
        End Property

        <DCDescription("InternalConstantEnum_Value_DescriptionAttribute")> <DCCategory("General_CategoryAttribute_Design")> <DefaultValue(0.0)>
        Public Overrides Property SingleValue() As Single
            Get
                ' CSng converts the stored property value. Reads and writes both go through the
                ' "Value" entry that CreateProperties adds.
                Return CSng(Properties("Value").Value)
            End Get
            Set(ByVal value As Single)
                Properties("Value").Value = value
            End Set
        End Property

        Protected Overrides ReadOnly Property Output() As IOutputPort
            Get
                Return DirectCast(MyBase.OutputPorts("Output"), IOutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Uses OutputPorts item 0, which is "Output" because CreatePorts adds only that one port.
        ''' Output and Format therefore refer to the same port.
        ''' </summary>
        Private Property Format() As PortFormat Implements IEnumeratedConstant.Format
            Get
                Return Me.OutputPorts.Item(0).Format
            End Get
            Set(ByVal value As PortFormat)
                Me.OutputPorts.Item(0).Format = value
            End Set
        End Property

#End Region

#Region " Constructor "

        Public Sub New()
            ' Chains to the integer constructor, so a parameterless instance starts at 0.
            Me.New(0)
        End Sub

        Public Sub New(ByVal value As Integer)

            MyBase.New()

            'A block must start with its ports
            CreatePorts()
            Me.SingleValue = value
            'Default size adapted to the value shows
            Me.Width = 96

        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            ' Ports are rebuilt in code after the base restores state; SingleValue is not assigned
            ' here.
            MyBase.New(info, context)

            'A block must start with its ports
            CreatePorts()

        End Sub

#End Region

#Region " Private methods "

        Protected Overrides Sub CreateProperties()

            MyBase.Properties.Add(New IntegerProperty("Value", 0I, 0I))

        End Sub

        Private Sub CreatePorts()

            MyBase.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

        End Sub

#End Region

#Region " Public methods "

        Public Overrides Function Clone() As Shape

            ' The copy builds its port in the constructor and holds 0 until CopyShapeProperties
            ' runs.
            Dim copy As New InternalConstantEnum()
            MyBase.CopyShapeProperties(copy)

            Return copy

        End Function

#End Region

    End Class

End Namespace
