' Defines a VAV diagram block that exposes one numeric input port named "DoZero" and one numeric
' output port named "Output", drawn with the pressure-sensor image. Both constructors build the
' ports through CreatePorts, and the typed port properties then fetch them from the port
' collections by those same names. The block's "Index" property is a LimitedResourceProperty bound
' to BacnetVavDiffPressureResource, which is also the type whose display name ProgrammaticName
' returns.
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data.Units

Namespace Shapes.Blocks.Bacnet
    <Serializable(), SinglePlatformRequirement("Bacnet"), SinglePlatformRequirement("Template:VavDiffPressure"), ContextualHelp(924)> Public Class BacnetDiffPressure
        Inherits Block
        Implements ISelfResourceManageable

        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return ResourceManager.GetResourceDisplayName(GetType(BacnetVavDiffPressureResource))
            End Get
        End Property

        Protected Overrides Function InternalGetImage() As Image
            Return GetBlockImage("PressureSensor")
        End Function

        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.VAV
            End Get
        End Property

        ''' <summary>
        ''' Marked NonSerialized, so this flag is never written to the stream, but VB runs field
        ''' initializers in every constructor, including the deserialization one, so restored blocks
        ''' also start with True.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True
        Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
            Get
                Return Me.m_ResourceManagementEnabled
            End Get
            Set(ByVal Value As Boolean)
                Me.m_ResourceManagementEnabled = Value
            End Set
        End Property

        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property DoZeroInput() As InputPort
            Get
                Return CType(Me.InputPorts("DoZero"), InputPort)
            End Get
        End Property


        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property Output() As OutputPort
            Get
                Return CType(Me.OutputPorts("Output"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Only this constructor sets the width to 120, and Clone relies on it to produce a fully
        ''' initialised copy.
        ''' </summary>
        Public Sub New()
            Me.CreatePorts()
            Me.Width = 120
        End Sub

        ''' <summary>
        ''' Ports are rebuilt here as well, so DoZeroInput and Output still find their named entries
        ''' on a deserialized block.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.CreatePorts()
        End Sub

        Private Sub CreatePorts()
            Me.InputPorts.Add(New InputPort(Me, "DoZero", PortType.Numeric, False))
            Me.OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
        End Sub

        Protected Overrides Sub CreateProperties()
            Me.Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetVavDiffPressureResource)))
        End Sub

        ''' <summary>
        ''' The copy comes from the parameterless constructor, giving it fresh ports and width 120,
        ''' before CopyShapeProperties transfers this block's shape properties onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim bacnetDiffPresssure As New BacnetDiffPressure()
            Me.CopyShapeProperties(bacnetDiffPresssure)
            Return bacnetDiffPresssure
        End Function


    End Class
End Namespace
