' Defines a collapsible block with one numeric output that selects a named value by its Register
' string. In the property grid the Register property is shown as Value, edited through
' BacnetSmartVueRegisterConverter, and marked with CompilationTrigger. Setting a non-empty value
' renames the block to match, and RefreshProperties.All makes the grid redraw every property after
' an edit.
#Region "Imports"

Imports System.ComponentModel

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.ContextualHelp

#End Region ' Imports

Namespace Shapes.Blocks.Bacnet

  <Serializable(), SinglePlatformRequirement("Bacnet"), SinglePlatformRequirement("ComSensor"), ContextualHelp(ContextualHelpIDs.BacnetSmartVueRegisterSelector)>
  Public Class BacnetSmartVueRegisterSelector
    Inherits CollapsibleBlock

#Region "Constructors/Initializers"

    ''' <summary>
    ''' Width is set before the ports are created; the deserialization constructor leaves width to
    ''' the restored state.
    ''' </summary>
    Public Sub New()
      Me.Width = 180

      CreatePorts()
    End Sub

    ' Deserialization constructor
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)

      CreatePorts()
    End Sub

    Protected Overrides Sub CreateProperties()
      ' The initial value is String.Empty, which matches the DefaultValue("") on Register.
      Properties.Add(New StringProperty("Register", String.Empty))
    End Sub

    Private Sub CreatePorts()
      ' Output is the only port, and the OutOutput shortcut finds it by this name.
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
    End Sub

#End Region ' Constructors/Initializers 

#Region "ProgrammaticName"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "ComSensor Value Selector"
      End Get
    End Property

#End Region ' ProgrammaticName

#Region "Image"

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return Shape.GetBlockImage("SmartSensorInput")
    End Function

#End Region ' Image

#Region "Category"

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.SmartSensor
      End Get
    End Property

#End Region ' Category

#Region "Register Property"

    <Browsable(False)>
    Public ReadOnly Property RegisterProperty As StringProperty
      Get
        Return CType(Properties("Register"), StringProperty)
      End Get
    End Property

#End Region ' Register Property

#Region "Register"

    ''' <summary>
    ''' RefreshProperties.All makes the grid redraw all properties after this one changes, so the
    ''' name change made in OnPropertyChanged shows at once.
    ''' </summary>
    <Description("The name of the value to select."), DisplayName("Value"), DCCategory("General_CategoryAttribute_Design"), DefaultValue(""), TypeConverter(GetType(BacnetSmartVueRegisterConverter)), CompilationTrigger, RefreshProperties(RefreshProperties.All)>
    Public Property Register As String
      Get
        Return CStr(RegisterProperty.Value)
      End Get
      Set(Value As String)
        RegisterProperty.Value = Value
      End Set
    End Property

#End Region ' Register

#Region "Port Shortcuts"

    <Browsable(False)>
    Public ReadOnly Property OutOutput As OutputPort
      Get
        Return CType(OutputPorts("Output"), OutputPort)
      End Get
    End Property

#End Region ' Port Shortcuts

#Region "Clone"

    ''' <summary>
    ''' The parameterless constructor supplies width and port, and CopyShapeProperties then copies
    ''' the register across.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      Dim s As New BacnetSmartVueRegisterSelector

      CopyShapeProperties(s)

      Return s
    End Function

#End Region ' Clone

#Region "Miscellaneous"

    Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
      ' The base handler runs first, then the rename.
      MyBase.OnPropertyChanged(prop, oldValue, newValue)

      ' Only non-empty values rename the block. Clearing the register keeps the name taken from
      ' the previous value.
      If prop Is Me.RegisterProperty _
      AndAlso Not String.IsNullOrEmpty(Me.Register) Then
        Me.Name = Me.Register
      End If
    End Sub

#End Region ' Miscellaneous

  End Class ' BacnetSmartVueRegisterSelector

End Namespace ' Braretix.Gpl.Model.Shapes.Blocks.Bacnet
