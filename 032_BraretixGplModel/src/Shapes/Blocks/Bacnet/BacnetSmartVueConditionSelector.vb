' Defines a collapsible block with one numeric output that selects a named condition by its
' Condition string. The property is created empty, is edited through
' BacnetSmartVueConditionConverter and carries CompilationTrigger. Setting a non-empty condition
' also renames the block to match it.
#Region "Imports"

Imports System.ComponentModel

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.ContextualHelp

#End Region ' Imports

Namespace Shapes.Blocks.Bacnet

  <Serializable(), SinglePlatformRequirement("Bacnet"), SinglePlatformRequirement("ComSensor"), ContextualHelp(ContextualHelpIDs.BacnetSmartVueConditionSelector)>
  Public Class BacnetSmartVueConditionSelector
    Inherits CollapsibleBlock

#Region "Constructors/Initializers"

    ''' <summary>
    ''' The width is set before the ports are created; the deserialization constructor sets no width
    ''' because the base restores the saved state.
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
      ' The initial value is String.Empty, which matches the DefaultValue("") on Condition.
      Properties.Add(New StringProperty("Condition", String.Empty))
    End Sub

    Private Sub CreatePorts()
      ' Output is the only port, and the OutOutput shortcut finds it by this name.
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
    End Sub

#End Region ' Constructors/Initializers 

#Region "ProgrammaticName"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        Return "ComSensor Condition Selector"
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

#Region "Condition Property"

    <Browsable(False)>
    Public ReadOnly Property ConditionProperty As StringProperty
      Get
        Return CType(Properties("Condition"), StringProperty)
      End Get
    End Property

#End Region ' Condition Property

#Region "Condition"

    ''' <summary>
    ''' The type converter shapes how the property grid edits and lists the value.
    ''' </summary>
    <Description("The name of the condition to select."), DCCategory("General_CategoryAttribute_Design"), DefaultValue(""), TypeConverter(GetType(BacnetSmartVueConditionConverter)), CompilationTrigger>
    Public Property Condition As String
      Get
        Return CStr(ConditionProperty.Value)
      End Get
      Set(Value As String)
        ConditionProperty.Value = Value
      End Set
    End Property

#End Region ' Condition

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
    ''' the condition across.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      Dim s As New BacnetSmartVueConditionSelector

      CopyShapeProperties(s)

      Return s
    End Function

#End Region ' Clone

#Region "Miscellaneous"

    Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
      ' The base handler runs first, then the rename.
      MyBase.OnPropertyChanged(prop, oldValue, newValue)

      ' Only non-empty values rename the block. Clearing the condition keeps the name taken from
      ' the previous condition.
      If prop Is Me.ConditionProperty _
      AndAlso Not String.IsNullOrEmpty(Me.Condition) Then
        Me.Name = Me.Condition
      End If
    End Sub

#End Region ' Miscellaneous

  End Class ' BacnetSmartVueConditionSelector

End Namespace ' Braretix.Gpl.Model.Shapes.Blocks.Bacnet
