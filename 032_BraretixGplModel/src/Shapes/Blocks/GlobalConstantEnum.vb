Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports Braretix.Gpl.Info.Service.Type
Imports Braretix.Gpl.Model.XmlTools
Imports Braretix.Gpl.Info
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represents an Enumerated Constant.
    ''' </summary>
    <Serializable()>
    <ContextualHelp(CH.Middleware.ConstantEnum_N)>
    <SinglePlatformRequirement("Lon")>
    Public Class GlobalConstantEnum
        Inherits GlobalConstant
        Implements IEnumeratedConstant

#Region " Properties "
        ''' <summary>
        ''' Gets the overridenable programmatic name of the object.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Index is zero-based and shown one-based: Index 1 gives "Constant Enum 2".
                ' Outside a document only the bare name is returned.
                Return If(Document IsNot Nothing, ("Constant Enum " & CStr(Index + 1)), "Constant Enum")
            End Get
        End Property

        ''' <summary>
        ''' Gets the image corresponding to the concrete shape type.
        ''' </summary>
        Protected Overloads Overrides Function InternalGetImage() As Image
            Return GetBlockImage("GlobalConstantEnum")
        End Function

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
                Return GetType(Configuration.NeuronChip.NeuronChipConstantEnum)
            End Get
        End Property

        ''' <summary>
        ''' The enumeration format lives on the output port, not in Properties. Being Private, it is
        ''' reachable only through IEnumeratedConstant.
        ''' </summary>
        Private Property Format() As PortFormat Implements IEnumeratedConstant.Format
            Get
                ' Position 0 is the Output port added in CreatePorts, so the ports must exist
                ' before Format is read or set.
                Return OutputPorts(0).Format
            End Get
            Set(ByVal value As PortFormat)
                OutputPorts(0).Format = value
            End Set
        End Property
#End Region

#Region " Constructor / Destructor "
        ''' <summary>
        ''' Creates a new instance of the GlobalConstantEnum object.
        ''' </summary>
        Public Sub New()
            ' MyBase.New runs implicitly before this line, so CreatePorts sees a fully constructed
            ' base.
            CreatePorts()

            Width = 120
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)

            ' Ports are not serialized. Both constructors rebuild them, so a deserialized constant
            ' also has its Output port at position 0.
            CreatePorts()
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' Creates the block properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.NeuronChip.NeuronChipConstantEnum)))
        End Sub

        Private Sub CreatePorts()
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))
            ' Output is the only port added, so position 0 refers to it. Marking it primary must
            ' follow the Add.
            CType(OutputPorts(0), Port).SetIsPrimary(True)
        End Sub

        ''' <summary>
        ''' Clones this Shape.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim Shp As New GlobalConstantEnum

            ' Only the shape properties are copied. The port comes from the new instance's
            ' constructor.
            CopyShapeProperties(Shp)

            Return Shp
        End Function
#End Region

    End Class
End Namespace
