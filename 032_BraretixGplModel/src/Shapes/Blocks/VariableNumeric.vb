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
    ''' Represents a numeric variable.
    ''' </summary>
    <Serializable()>
    <ContextualHelp(CH.Middleware.VariableNum_N)>
    <SinglePlatformRequirement("Lon")>
    Public Class VariableNumeric
        Inherits Variable

#Region " Properties "
        ''' <summary>
        ''' Gets the overridenable programmatic name of the object.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Index is zero-based and shown one-based: Index 2 gives "Variable Numeric 3".
                ' Outside a document only the bare name is returned.
                Return If(Document IsNot Nothing, ("Variable Numeric " & CStr(Index + 1)), "Variable Numeric")
            End Get
        End Property

        ''' <summary>
        ''' Gets the image corresponding to the concrete shape type.
        ''' </summary>
        Protected Overloads Overrides Function InternalGetImage() As Image
            Return GetBlockImage("VariableNumeric")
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
                Return GetType(Configuration.NeuronChip.NeuronChipVariableNumeric)
            End Get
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
        ''' Creates a new instance of the VariableNumeric object.
        ''' </summary>
        Public Sub New()
            ' The port type is handed to the base Variable. The deserialization constructor must
            ' pass the same type.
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
            Properties.Add(New LimitedResourceProperty("Index", GetType(Configuration.NeuronChip.NeuronChipVariableNumeric)))
            ' Persistent values come from their own resource type, separate from the numeric
            ' variable slot used by Index.
            Properties.Add(New LimitedResourceProperty("PersistentValueIndex", GetType(Configuration.PersistentValueResource), False, True))
        End Sub

        ''' <summary>
        ''' Clones this Shape.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            ' Only the shape properties are copied. The new instance's ports come from its own
            ' constructor.
            Dim Shp As New VariableNumeric

            CopyShapeProperties(Shp)

            Return Shp
        End Function
#End Region

    End Class
End Namespace
