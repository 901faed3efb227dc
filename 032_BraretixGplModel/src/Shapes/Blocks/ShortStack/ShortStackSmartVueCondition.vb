' Models a collapsible block with one numeric input and one numeric output, labelled by a
' condition name picked from a list and tied to a ShortStackSmartVueModuleResource slot through
' the "ModuleIndex" property. CreateProperties adds ModuleIndex and Condition, and both
' constructors add the two ports. OnPropertyChanged keeps the block name in step with Condition.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks.BraretixBlocks
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Shapes.Blocks.ShortStack
    <Serializable(),
    SinglePlatformRequirement("ShortStack"),
    SinglePlatformRequirement("ComSensor"),
    ContextualHelp(911)>
    Public Class ShortStackSmartVueCondition
        Inherits CollapsibleBlock
        Implements ILimitedResource


#Region "Public Overrides"
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' Without a project the name carries no number. With a project, the zero-based
                ' Index is shown one-based; for example, Index 0 gives "ComSensor 1 Condition".
                If Project Is Nothing Then
                    Return "ComSensor Condition"
                Else
                    Return String.Format("ComSensor {0} Condition", Index + 1)
                End If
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
        ''' <summary>
        ''' The key "ModuleIndex" must match the name used in CreateProperties, where the property
        ''' is created with resource management disabled.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
            Get
                Return DirectCast(Properties("ModuleIndex"), LimitedResourceProperty)
            End Get
        End Property

        <Browsable(False)>
        Public Property Index() As Integer Implements ILimitedResource.Index
            Get
                Return CInt(IndexProperty.Value)
            End Get
            Set(ByVal Value As Integer)
                IndexProperty.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Must name the same type that CreateProperties passes to the LimitedResourceProperty.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ResourceType() As Type Implements ILimitedResource.ResourceType
            Get
                Return GetType(ShortStackSmartVueModuleResource)
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ConditionProperty() As StringProperty
            Get
                Return DirectCast(Properties("Condition"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' The converter supplies the pick list of project condition names. The value is stored as
        ''' a plain string, so nothing in this block changes it if the project's conditions change
        ''' later.
        ''' </summary>
        <DCCategory("General_CategoryAttribute_Design"),
        Description("The name of the condition to use."),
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
        Public ReadOnly Property InputInput() As InputPort
            Get
                Return InputPorts.Item("Input")
            End Get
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
        ''' Index is written as 0 after the ports exist; the deserialization constructor does not
        ''' set Index.
        ''' </summary>
        Public Sub New()
            Width = 132

            CreatePorts()
            Index = 0
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region ' Constructors

#Region "Protected Methods"
        Protected Overrides Sub CreateProperties()
            Properties.Add(New LimitedResourceProperty("ModuleIndex", GetType(ShortStackSmartVueModuleResource)))
            ' DisableResourceManagement can only be set after the Add, because IndexProperty reads
            ' the property back from the collection by name.
            IndexProperty.DisableResourceManagement = True
            Properties.Add(New StringProperty("Condition", String.Empty))
        End Sub

        Private Sub CreatePorts()
            InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 1))
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))

        End Sub


        ''' <summary>
        ''' The clone is built through the public constructor, so it gets Width, ports and Index 0
        ''' there before CopyShapeProperties copies this block's properties onto it.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim block = New ShortStackSmartVueCondition
            CopyShapeProperties(block)
            Return block
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, oldValue As Object, newValue As Object)
            MyBase.OnPropertyChanged(prop, oldValue, newValue)

            ' Only the Condition property instance, checked by reference, triggers a rename. An
            ' empty or Nothing Condition leaves the previous Name in place.
            If Object.ReferenceEquals(prop, ConditionProperty) Then
                If Not String.IsNullOrEmpty(Condition) Then
                    Me.Name = Condition
                End If
            End If

        End Sub

#End Region ' Protected Methods

    End Class

End Namespace
