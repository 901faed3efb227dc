' Models a collapsible block with no inputs and one numeric output, labelled by a condition name
' picked from the same list as ShortStackSmartVueCondition. Unlike that block, it has no module
' index or resource type. Its only property is Condition, added in CreateProperties, and
' OnPropertyChanged renames the block to follow it; both constructors add the output port.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks.BraretixBlocks

Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack


Namespace Shapes.Blocks.ShortStack
    <Serializable(),
    SinglePlatformRequirement("ShortStack"),
    SinglePlatformRequirement("ComSensor"),
    ContextualHelp(1101)>
    Public Class ShortStackSmartVueConditionSelector
        Inherits CollapsibleBlock

#Region "Public Overrides"
        ''' <summary>
        ''' The name is a constant and does not depend on the project or on Condition.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "ComSensor Condition Selector"
            End Get
        End Property

        ''' <summary>
        ''' Retrieves the image (bitmap) to display when this Block is displayed on the Canvas.
        ''' </summary>
        ''' <returns>An instance implementing Image if an image was retrieved; 'Nothing' (null) otherwise.
        ''' </returns>
        Protected Overrides Function InternalGetImage() As System.Drawing.Image
            Return GetBlockImage("SmartSensorInput")
        End Function


        Public Overrides ReadOnly Property Category() As BlockCategory
            Get
                Return BlockCategory.SmartSensor
            End Get
        End Property
#End Region ' Public Overrides

#Region "Public Properties"
        <Browsable(False)>
        Public ReadOnly Property ConditionProperty() As StringProperty
            Get
                Return DirectCast(Properties("Condition"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' Shares ShortStackSmartVueConditionConverter with ShortStackSmartVueCondition, so both
        ''' blocks offer the same sorted, exclusive list of condition names.
        ''' </summary>
        <DCCategory("General_CategoryAttribute_Design"),
        Description("The name of the condition to select."),
        DefaultValue(""),
        CompilationTrigger,
        TypeConverter(GetType(ShortStackSmartVueConditionConverter))>
        Public Property Condition As String
            Get
                Return CStr(ConditionProperty.Value)
            End Get
            Set(value As String)
                ConditionProperty.Value = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property OutOutput() As OutputPort
            Get
                Return OutputPorts.Item("Output")
            End Get
        End Property
#End Region ' Public Properties

#Region "Constructors"

        ''' <summary>
        ''' Width is set before the port is created; this block is wider than the condition block,
        ''' at 180 against 132.
        ''' </summary>
        Public Sub New()
            Width = 180

            CreatePorts()
        End Sub

        ''' <summary>
        ''' Only the port is re-added on deserialization; Width is not set on this path.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region ' Constructors

#Region "Protected Methods"
        Protected Overrides Sub CreateProperties()
            Properties.Add(New StringProperty("Condition", String.Empty))
        End Sub

        ''' <summary>
        ''' The port name "Output" is the key OutOutput uses to look the port up.
        ''' </summary>
        Private Sub CreatePorts()
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))

        End Sub


        ''' <summary>
        ''' The clone is built through the public constructor and then receives this block's
        ''' properties from CopyShapeProperties.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim block = New ShortStackSmartVueConditionSelector
            CopyShapeProperties(block)
            Return block
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, oldValue As Object, newValue As Object)
            MyBase.OnPropertyChanged(prop, oldValue, newValue)

            ' Only the Condition property instance, checked by reference, triggers a rename. An
            ' empty or Nothing Condition leaves the previous Name unchanged.
            If Object.ReferenceEquals(prop, ConditionProperty) Then
                If Not String.IsNullOrEmpty(Condition) Then
                    Me.Name = Condition
                End If
            End If

        End Sub

#End Region ' Protected Methods

    End Class

End Namespace
