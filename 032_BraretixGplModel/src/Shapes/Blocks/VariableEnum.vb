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
    ''' Represents an Enumerated Variable.
    ''' </summary>
    <Serializable()>
    <ContextualHelp(CH.Middleware.VariableEnum_N)>
    <SinglePlatformRequirement("Lon")>
    Public Class VariableEnum
        Inherits Variable
        Implements IEnumeratedConstant

#Region " Properties "
        ''' <summary>
        ''' Gets the overridenable programmatic name of the object.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Index is zero-based and shown one-based: Index 0 gives "Variable Enum 1".
                ' Outside a document only the bare name is returned.
                Return If(Document IsNot Nothing, ("Variable Enum " & CStr(Index + 1)), "Variable Enum")
            End Get
        End Property

        ''' <summary>
        ''' Gets the image corresponding to the concrete shape type.
        ''' </summary>
        Protected Overloads Overrides Function InternalGetImage() As Image
            Return GetBlockImage("VariableEnum")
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
                Return GetType(Configuration.NeuronChip.NeuronChipVariableEnum)
            End Get
        End Property

        ''' <summary>
        ''' The enumeration format lives on the output port, not in Properties. Being Private, it is
        ''' reachable only through IEnumeratedConstant.
        ''' </summary>
        Private Property Format() As PortFormat Implements IEnumeratedConstant.Format
            Get
                ' This class adds no ports itself, so position 0 is whichever port the base
                ' Variable created first.
                Return OutputPorts(0).Format
            End Get
            Set(ByVal value As PortFormat)
                OutputPorts(0).Format = value
            End Set
        End Property

        ''' <summary>
        ''' Declared by the base Variable. It reads the "PersistentValueIndex" key, which must match
        ''' CreateProperties.
        ''' </summary>
        Protected Overrides ReadOnly Property PersistentValueIndexProperty() As LimitedResourceProperty
            Get
                Return CType(Properties("PersistentValueIndex"), LimitedResourceProperty)
            End Get
        End Property

#End Region

#Region " Constructor / Destructor "
        ''' <summary>
        ''' Creates a new instance of the VariableEnum object.
        ''' </summary>
        Public Sub New()
            ' Both constructors hand the base PortType.Numeric, so a new and a deserialized
            ' variable get the same port type.
            MyBase.New(PortType.Numeric)

            Width = 120
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context, PortType.Numeric)
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' Creates the block properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.NeuronChip.NeuronChipVariableEnum)))
            ' Persistent values come from their own resource type, separate from the enum variable
            ' slot used by Index.
            Properties.Add(New LimitedResourceProperty("PersistentValueIndex", GetType(Configuration.PersistentValueResource), False, True))
        End Sub

        ''' <summary>
        ''' Clones this Shape.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim Shp As New VariableEnum

            ' Only the shape properties are copied. The new instance's ports come from the base
            ' Variable constructor.
            CopyShapeProperties(Shp)

            Return Shp
        End Function
#End Region

    End Class
End Namespace
