' Models a collapsible block with one numeric output for a value picked by name. The value is
' stored in the "Register" property and shown in the grid as "Value", and its choices come from
' ShortStackSmartVueRegisterConverter. OnPropertyChanged renames the block to follow the chosen
' value, and both constructors add the output port.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Shapes.Blocks.BraretixBlocks

Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack


Namespace Shapes.Blocks.ShortStack
    <Serializable(),
    SinglePlatformRequirement("ShortStack"),
    SinglePlatformRequirement("ComSensor"),
    ContextualHelp(1100)>
    Public Class ShortStackSmartVueRegisterSelector
        Inherits CollapsibleBlock

#Region "Public Overrides"
        ''' <summary>
        ''' The name is a constant and does not depend on the project or on Register.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                Return "ComSensor Value Selector"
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
        Public ReadOnly Property RegisterProperty() As StringProperty
            Get
                Return DirectCast(Properties("Register"), StringProperty)
            End Get
        End Property

        ''' <summary>
        ''' DisplayName changes only the grid label, while the stored key stays "Register".
        ''' RefreshProperties.All makes the grid re-read every property after a change, not just
        ''' this one.
        ''' </summary>
        <DCCategory("General_CategoryAttribute_Design"),
        Description("The name of the value to use."),
        DisplayName("Value"),
        DefaultValue(""),
        CompilationTrigger,
        TypeConverter(GetType(ShortStackSmartVueRegisterConverter)),
        RefreshProperties(RefreshProperties.All)>
        Public Property Register As String
            Get
                Return CStr(RegisterProperty.Value)
            End Get
            Set(value As String)
                RegisterProperty.Value = value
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
        ''' Width is set before the port is created; the deserialization constructor sets no width.
        ''' </summary>
        Public Sub New()
            Width = 180

            CreatePorts()
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            CreatePorts()
        End Sub

#End Region ' Constructors

#Region "Protected Methods"
        ''' <summary>
        ''' The key "Register" must match the name RegisterProperty looks up.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            Properties.Add(New StringProperty("Register", String.Empty))
        End Sub

        Private Sub CreatePorts()
            ' The port name "Output" is the key OutOutput uses to look the port up.
            OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))

        End Sub


        ''' <summary>
        ''' The clone is built through the public constructor and then receives this block's
        ''' properties from CopyShapeProperties.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim block = New ShortStackSmartVueRegisterSelector
            CopyShapeProperties(block)
            Return block
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal prop As ShapeProperty, oldValue As Object, newValue As Object)
            MyBase.OnPropertyChanged(prop, oldValue, newValue)

            ' Only the Register property instance, checked by reference, triggers a rename. An
            ' empty or Nothing value keeps the previous Name.
            If Object.ReferenceEquals(prop, RegisterProperty) Then
                If Not String.IsNullOrEmpty(Register) Then
                    Me.Name = Register
                End If
            End If

        End Sub

#End Region ' Protected Methods

    End Class

End Namespace
