Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks.Design
Imports Braretix.Gpl.Model.Shapes.Blocks.Values
Imports Braretix.Gpl.Model.Support
Imports RALNEZO.Shared
Imports Braretix.Gpl.Info
Namespace Shapes.Blocks
''' <summary>
''' A Block that detects if null values enter its ports.
''' </summary>
<Serializable()>
<SinglePlatformRequirement("NullableType")>
<ContextualHelp(560)>
Public Class IsNull
    Inherits Block

    ''' <summary>
    ''' "Is Null" is the block's programmatic name. "Null Value" is used by NullInternalConstant, so
    ''' the two names stay distinct.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Is Null"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image

        Return Shape.GetBlockImage("IsNull")

    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
        Get
            Return BlockCategory.Comparator
        End Get
    End Property

#Region "Constructors"

    ''' <summary>
    ''' Creates a new IsNull block.
    ''' </summary>
    Public Sub New()

        ' CreatePorts must run first. The next line reaches the output by index 0, which is the
        ' Output port only because it is the single output added.
        CreatePorts()

        OutputPorts(0).Format = New BooleanFormat

    End Sub

    ''' <summary>
    ''' Creates a new IsNull block based on data.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

        MyBase.New(info, context)

        ' Ports are rebuilt after the base restores its data, giving the same two ports as a new
        ' block.
        CreatePorts()

    End Sub

    ''' <summary>
    ''' Creates mandatory ports according to block type.
    ''' </summary>
    Private Sub CreatePorts()

        ' Both ports are Numeric. The public constructor marks the output as Boolean only through
        ' its Format, so the port type itself stays numeric.
        InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True))
        OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, True))

    End Sub

#End Region

    Public Overrides Function Clone() As Shape

        ' The clone is built through the public constructor, so it gets fresh ports and the
        ' Boolean output format before the shape properties are copied.
        Dim clonedBlock As New IsNull

        CopyShapeProperties(clonedBlock)

        Return clonedBlock

    End Function

End Class


''' <summary>
''' A Null value. Used when using a disconnected input as a tag group selects opportunistically only its connected inputs.
''' </summary>
<Serializable()>
<ComponentModel.DefaultProperty("Description")>
<ContextualHelp(638)>
Public Class NullInternalConstant
    Inherits InternalConstantNumeric

    ''' <summary>
    ''' Internal name cannot be changed for a constant.
    ''' </summary>
    <Browsable(False)>
    Public Overrides Property Name As String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property


    ''' <summary>
    ''' Represents the constant's value.
    ''' </summary>
    <Browsable(False)>
    Public Overrides Property SingleValue As Single
        Get
            ' Null is represented as NaN. The getter ignores whatever the base stores, so every
            ' read yields NaN.
            Return Single.NaN
        End Get
        Set(ByVal value As Single)
            'Cannot update the value of a null internal constant
        End Set
    End Property

    Public Overrides ReadOnly Property ProgrammaticName As String
        Get
            Return "Null Value"
        End Get
    End Property

    Protected Overrides Function InternalGetImage() As Image

        Return Shape.GetBlockImage("IsNull")

    End Function

    Public Sub New()
        ' The base is seeded with NaN as well, so its stored value agrees with what SingleValue
        ' reports.
        MyBase.New(Double.NaN)

    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

        MyBase.New(info, context)

    End Sub

    Public Overrides Function Clone() As Shape

        Dim clonedBlock As New NullInternalConstant

        CopyShapeProperties(clonedBlock)

        Return clonedBlock

    End Function
End Class

End Namespace
