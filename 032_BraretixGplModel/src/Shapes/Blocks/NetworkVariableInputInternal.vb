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
    ''' Represents an internal network variable input.
    ''' </summary>
    <Serializable()>
    <SinglePlatformRequirement("Debug")>
    Public Class NetworkVariableInputInternal
        Inherits NetworkVariableInternal

#Region " Properties "
        ''' <summary>
        ''' Gets the overridenable programmatic name of the object.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Index is zero-based and shown one-based: Index 0 gives "Internal Network
                ' Variable Input 1". Outside a document only the bare name is returned.
                Return If(Document IsNot Nothing, ("Internal Network Variable Input " & CStr(Index + 1)), "Internal Network Variable Input")
            End Get
        End Property

        ''' <summary>
        ''' Gets the image corresponding to the concrete shape type.
        ''' </summary>
        Protected Overloads Overrides Function InternalGetImage() As Image
            Return GetBlockImage("NetworkVariableInput")
        End Function

        ''' <summary>
        ''' Gets the category of this Block.
        ''' </summary>
        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.NetworkVariableInput
            End Get
        End Property

        ''' <summary>
        ''' Gets the output OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                ' Each output accessor looks up its port by the exact name added in CreatePorts.
                ' Renaming a port in one place and not the other breaks the lookup.
                Return CType(OutputPorts("Output"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the Com Failure OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ComFailureOutput() As OutputPort
            Get
                Return CType(OutputPorts("Com Failure"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the Update OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property UpdateOutput() As OutputPort
            Get
                Return CType(OutputPorts("Update"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the HiSel OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property HiSelOutput() As OutputPort
            Get
                Return CType(OutputPorts("HiSel"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the HiSel Subnet Id OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property HiSelSubnetIdOutput() As OutputPort
            Get
                ' The names contain spaces, for example "HiSel Subnet Id", and must be matched
                ' exactly.
                Return CType(OutputPorts("HiSel Subnet Id"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the HiSel Node Id OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property HiSelNodeIdOutput() As OutputPort
            Get
                Return CType(OutputPorts("HiSel Node Id"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the LowSel OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property LowSelOutput() As OutputPort
            Get
                Return CType(OutputPorts("LowSel"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the LowSel Subnet Id OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property LowSelSubnetIdOutput() As OutputPort
            Get
                Return CType(OutputPorts("LowSel Subnet Id"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the LowSel Node Id OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property LowSelNodeIdOutput() As OutputPort
            Get
                Return CType(OutputPorts("LowSel Node Id"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the Sum OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property SumOutput() As OutputPort
            Get
                Return CType(OutputPorts("Sum"), OutputPort)
            End Get
        End Property

        ''' <summary>
        ''' Gets the Average OutputPort of this Block.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property AverageOutput() As OutputPort
            Get
                ' The port is named "Avg", not "Average". The property name and the port key
                ' differ.
                Return CType(OutputPorts("Avg"), OutputPort)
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
                Return GetType(Configuration.NeuronChip.NeuronChipNetworkVariableInput)
            End Get
        End Property
#End Region

#Region " Constructor / Destructor "
        ''' <summary>
        ''' Creates a new instance of the NetworkVariableInputInternal object.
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

            ' Ports are not serialized. Both constructors rebuild all eleven, so this call must
            ' stay in the deserialization path.
            CreatePorts()
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' Creates the block properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.NeuronChip.NeuronChipNetworkVariableInput)))
        End Sub

        Private Sub CreatePorts()
            ' This block has no input ports. All eleven outputs are numeric, and Output is added
            ' first.
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Com Failure", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "HiSel", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "HiSel Subnet Id", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "HiSel Node Id", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "LowSel", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "LowSel Subnet Id", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "LowSel Node Id", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Sum", PortType.Numeric))
            OutputPorts.Add(New OutputPort(Me, "Avg", PortType.Numeric))

            ' OutOutput looks the port up by name, so it must run after all the Adds above. Only
            ' Output is primary.
            OutOutput.SetIsPrimary(True)
        End Sub

        ''' <summary>
        ''' Clones this shape.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim Shp As New NetworkVariableInputInternal

            ' Only the shape properties are copied. All eleven ports come from the new instance's
            ' constructor.
            CopyShapeProperties(Shp)

            Return Shp
        End Function
#End Region

    End Class
End Namespace
