Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports Braretix.Gpl.Model.XmlTools
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Service.Type
Imports System.Runtime.Serialization

Namespace Shapes.Blocks

    ''' <summary>
    ''' Represents a Numeric Constant.
    ''' </summary>
    <Serializable()>
    <ContextualHelp(CH.Middleware.ConstantNum_N)>
    <SinglePlatformRequirement("Lon")>
    Public Class GlobalConstantNumeric
        Inherits GlobalConstant

#Region " Properties "
        ''' <summary>
        ''' Gets the overridenable programmatic name of the object.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Index is zero-based and shown one-based: Index 0 gives "Constant Numeric 1".
                ' Outside a document only the bare name is returned.
                Return If(Document IsNot Nothing, ("Constant Numeric " & CStr(Index + 1)), "Constant Numeric")
            End Get
        End Property

        ''' <summary>
        ''' Gets the image corresponding to the concrete shape type.
        ''' </summary>
        Protected Overloads Overrides Function InternalGetImage() As Image
            Return GetBlockImage("GlobalConstantNumeric")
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
                Return GetType(Configuration.NeuronChip.NeuronChipConstantNumeric)
            End Get
        End Property
#End Region

#Region " Constructor / Destructor "
        ''' <summary>
        ''' Creates a new instance of the GlobalConstantNumeric object.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            CreatePorts()

            Width = 120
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
            Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.NeuronChip.NeuronChipConstantNumeric)))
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
            Dim Shp As New GlobalConstantNumeric

            ' Only the shape properties are copied. The port comes from the new instance's
            ' constructor.
            CopyShapeProperties(Shp)

            Return Shp
        End Function
#End Region

    End Class
End Namespace
