' Defines a diagram block that reads one named condition from a ComSensor module, chosen by its
' ModuleIndex property with resource management switched off. The Condition string is picked from
' the values BacnetSmartVueConditionConverter offers. Setting it to a non-empty value renames the
' block to match, and the display name is built from the module index.
Imports System.ComponentModel
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Blocks
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.Model.Shapes.TypeConverters

Namespace Shapes.Blocks.Bacnet

  <Serializable()>
  <SinglePlatformRequirement("Bacnet"), SinglePlatformRequirement("ComSensor"), ContextualHelp(911)>
  Public Class BacnetSmartVueCondition
    Inherits CollapsibleBlock
    Implements ILimitedResource

#Region "Public members"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' The name is 1-based: Index 0 gives "ComSensor 1 Condition". Without a project the number
        ' is left out.
        If Me.Project Is Nothing Then Return "ComSensor Condition"
        Return String.Format("ComSensor {0} Condition", Me.Index + 1)
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("SmartSensorInput")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.SmartSensor
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return CType(Properties("ModuleIndex"), LimitedResourceProperty)
      End Get
    End Property

    <Browsable(False)>
    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        Return CInt(IndexProperty.Value)
      End Get
      Set(value As Integer)
        IndexProperty.Value = value
      End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(BacnetSmartVueModuleResource)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ConditionProperty As StringProperty
      Get
        Return CType(Properties("Condition"), StringProperty)
      End Get
    End Property

    <Description("The name of the condition to use."),
    DCCategory("General_CategoryAttribute_Design"),
    DefaultValue(""),
    TypeConverter(GetType(BacnetSmartVueConditionConverter)),
    CompilationTrigger()>
    Public Property Condition As String
      Get
        Return CType(ConditionProperty.Value, String)
      End Get
      Set(value As String)
        ConditionProperty.Value = value
      End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property InputInput() As InputPort
      Get
        Return CType(InputPorts("Input"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutOutput() As OutputPort
      Get
        Return CType(OutputPorts("Output"), OutputPort)
      End Get
    End Property

#End Region

#Region "Construction"
    ''' <summary>
    ''' Index = 0 relies on the ModuleIndex property already existing, which CreateProperties
    ''' provides.
    ''' </summary>
    Public Sub New()
      Width = 132
      CreatePorts()
      Index = 0
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

#End Region

#Region "Public methods"

    Protected Overrides Sub CreateProperties()
      Properties.Add(New LimitedResourceProperty("ModuleIndex", GetType(BacnetSmartVueModuleResource)))
      ' Resource management is switched off, so the module index is kept as a plain value rather
      ' than reserved in the resource pool.
      IndexProperty.DisableResourceManagement = True
      ' Condition starts empty, matching the DefaultValue("") shown in the property grid.
      Properties.Add(New StringProperty("Condition", String.Empty))
    End Sub

    Private Sub CreatePorts()
      ' The extra argument 1 matches the one passed for the single input of the register block.
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 1))

      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))

    End Sub

    Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
      Dim newInput As New BacnetSmartVueCondition()
      CopyShapeProperties(newInput)
      Return newInput
    End Function

    ''' <summary>
    ''' Only a non-empty condition renames the block; clearing the condition keeps the last name.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
      MyBase.OnPropertyChanged(prop, oldValue, newValue)

      If prop Is ConditionProperty AndAlso Not String.IsNullOrEmpty(Condition) Then
        Name = Condition
      End If
    End Sub


#End Region
  End Class

End Namespace
