Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.XmlTools
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Service.Type

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represents an internal network variable output.
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("Debug")>
    Public Class NetworkVariableOutputInternal
        Inherits NetworkVariableInternal

#Region " Properties "
        ''' <summary>
        ''' Gets the overridenable programmatic name of the object.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Index is zero-based and shown one-based: Index 0 gives "Internal Network
                ' Variable Output 1". Outside a document only the bare name is returned.
                Return If(Document IsNot Nothing, ("Internal Network Variable Output " & CStr(Index + 1)), "Internal Network Variable Output")
            End Get
        End Property

        ''' <summary>
        ''' Gets the image corresponding to the concrete shape type.
        ''' </summary>
        Protected Overloads Overrides Function InternalGetImage() As Image
            Return GetBlockImage("NetworkVariableOutput")
        End Function

        ''' <summary>
        ''' Gets the category of this Block.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.NetworkVariableOutput
            End Get
        End Property

        ''' <summary>
        ''' Gets the <c>InputPort</c> of this block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property InInput() As InputPort
            Get
                ' Ports are looked up by name. "Input" and "Output" must match the names added in
                ' CreatePorts.
                Return CType(InputPorts("Input"), InputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the <c>OutputPort</c> of this block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return CType(OutputPorts("Output"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the <c>LimitedResourceProperty</c> associated with this object.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property IndexProperty() As LimitedResourceProperty
            Get
                Return CType(Properties("Index"), LimitedResourceProperty)
            End Get
        End Property

        ''' <summary>
        ''' Gets the type of the resource associated with this object.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property ResourceType() As Type
            Get
                ' Must match the resource type given to the "Index" property in CreateProperties.
                Return GetType(Configuration.NeuronChip.NeuronChipNetworkVariableOutput)
            End Get
        End Property
#End Region

#Region " Constructor / Destructor "
        ''' <summary>
        ''' Creates a new instance of the NetworkVariableOutputInternal object.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            CreatePorts()

            Width = 156
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            ' Ports are not serialized. Both constructors rebuild them, so this call must stay in
            ' the deserialization path.
            CreatePorts()
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' Creates the block properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.NeuronChip.NeuronChipNetworkVariableOutput)))
        End Sub

        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))

            ' OutOutput looks the port up by name, so it must run after the Add above.
            OutOutput.SetIsPrimary(True)
        End Sub

        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim Shp As New NetworkVariableOutputInternal

            ' Only the shape properties are copied. Both ports come from the new instance's
            ' constructor.
            CopyShapeProperties(Shp)

            Return Shp
        End Function
#End Region

    End Class
End Namespace
