' Defines three ShortStack block shapes: a generic floating output, an LCD screen and a sunblind
' output. Each block builds its ports in a private CreatePorts routine and reads them back through
' typed accessors that look up the port collections by the same name strings. Both constructors
' call CreatePorts, but only the parameterless constructor also assigns port display formats and
' the block width. Clone builds a new instance through that parameterless constructor and then
' lets CopyShapeProperties carry the shape state over. Each block keeps its resource slot in a
' LimitedResourceProperty registered under "Index", and the Index property converts its Value with
' CInt.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.General
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Shapes.Blocks.ShortStack

  ''' <summary>
  ''' Defines a generic floating output module (aka jalousie)
  ''' </summary>
  <Serializable, SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:HardwareOutput"), ContextualHelp(850)> _
  Public Class GenericShortStackFloatingOutput
    Inherits Block
    Implements IGenericBlock

    ''' <summary>
    ''' Deserialization path: the base class restores the shape, then CreatePorts rebuilds the five
    ''' ports and their dependencies. The Boolean formats and the Width set in the parameterless
    ''' constructor are not reapplied here.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' Always prefixes "Generic " to the display name of the floating output resource type.
        ' Unlike the other blocks in this file, it never consults an assigned resource, so every
        ' instance shows the same name.
        Return "Generic " & ResourceManager.GetResourceDisplayName(GetType(BacnetFloatingOutputResource))
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("FloatingOutput")
    End Function

    ''' <summary>
    ''' CreatePorts must run first because OpenStateOutput and CloseStateOutput find their ports by
    ''' name, and those ports only exist once CreatePorts has added them.
    ''' </summary>
    Public Sub New()
      CreatePorts()
      DirectCast(OpenStateOutput, OutputPort).Format = New BooleanFormat
      DirectCast(CloseStateOutput, OutputPort).Format = New BooleanFormat
      Me.Width = 144
    End Sub

    Protected Overrides Sub CreateProperties()
      ' The property must be added before the next line, because IndexProperty reads it back from
      ' Properties by the name "Index".
      Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetFloatingOutputResource)))
      ' AutoAssign is switched off here and in the sunblind output; the LCD screen leaves it at
      ' whatever LimitedResourceProperty defaults to.
      IndexProperty.AutoAssign = False
    End Sub

    ''' <summary>
    ''' Port names act as keys for the accessor properties below. Input and output "Position" share
    ''' a name but live in separate collections, so they do not collide.
    ''' </summary>
    Private Sub CreatePorts()
      InputPorts.Add(New InputPort(Me, "Number", PortType.Numeric, True))
      InputPorts.Add(New InputPort(Me, "Position", PortType.Numeric, False))
      OutputPorts.Add(New OutputPort(Me, "Position", PortType.Numeric, False))
      OutputPorts.Add(New OutputPort(Me, "Close", PortType.Numeric, False))
      OutputPorts.Add(New OutputPort(Me, "Open", PortType.Numeric, False))
      ' The Number input is made a dependency-only port with an offset value of -1; the remaining
      ' lines then make every other port list Number as an input dependency.
      CType(NumberInput.Configuration, InputPortConfiguration).DependencyOnly = True
      CType(NumberInput.Configuration, InputPortConfiguration).DependencyOffsetValue = -1
      PositionInput.Configuration.InputDependencies.Add(NumberInput)
      ' The loop runs after all three outputs are added, so Position, Close and Open each gain the
      ' Number dependency; an output added after this loop would not.
      For Each output As OutputPort In OutputPorts
        output.Configuration.InputDependencies.Add(NumberInput)
      Next output
      ' Position is the only output marked primary; Open and Close are plain outputs.
      CType(Me.PositionOutput, OutputPort).SetIsPrimary(True)
    End Sub

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Generics
      End Get
    End Property

    'BLOCK"S RESOURCES DEFINITION
    <Browsable(False)> _
    Public ReadOnly Property IndexProperty As LimitedResourceProperty
      Get
        ' DirectCast needs the entry registered by CreateProperties to be a
        ' LimitedResourceProperty; any other type stored under "Index" would throw
        ' InvalidCastException here.
        Return DirectCast(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    <Browsable(False)> _
    Public Property Index As Integer
      Get
        ' CInt converts whatever the property holds; a value CInt cannot convert raises an
        ' exception instead of returning a default.
        Return CInt(IndexProperty.Value)
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ResourceType As Type
      Get
        Return GetType(BacnetFloatingOutputResource)
      End Get
    End Property

    'INPORTS
    <Browsable(False)> _
    Public ReadOnly Property NumberInput As InputPort
      Get
        ' The name must match the one used in CreatePorts exactly, or the lookup will not find the
        ' port.
        Return DirectCast(InputPorts("Number"), InputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property PositionInput As InputPort
      Get
        Return DirectCast(InputPorts("Position"), InputPort)
      End Get
    End Property

    'OUTPORTS
    <Browsable(False)> _
    Public ReadOnly Property PositionOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Position"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property OpenStateOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Open"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property CloseStateOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Close"), OutputPort)
      End Get
    End Property

    ''' <summary>
    ''' The new instance gets fresh ports and formats from the parameterless constructor before
    ''' CopyShapeProperties copies this shape's state onto it.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      Dim genericModule As New GenericShortStackFloatingOutput
      CopyShapeProperties(genericModule)
      Return genericModule
    End Function

    ''' <summary>
    ''' Links this generic block to the concrete ShortStackFloatingOutput block type.
    ''' </summary>
    Public Function GetPrimeBlockType() As System.Type Implements IGenericBlock.GetPrimeBlockType
      Return GetType(ShortStackFloatingOutput)
    End Function

  End Class

  ''' <summary>
  ''' Defines the LCD screen
  ''' </summary>
  <Serializable, SinglePlatformRequirement("LcdScreen"), SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:LcdConfig"), ContextualHelp(1957)> _
  Public Class ShortStackLcdScreen
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource

    ''' <summary>
    ''' Not serialized; it is read and written only through the private interface property below, so
    ''' callers reach it only through an ISelfResourceManageable reference.
    ''' </summary>
    <NonSerialized> _
    Private m_ResourceManagementEnabled As Boolean = True

    Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

    ''' <summary>
    ''' Rebuilds the single Reliability port after deserialization; its enumeration format and the
    ''' width are set only by the parameterless constructor.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' Uses the assigned resource's own display name only when the block sits in a document and
        ' a resource is attached. For example, a block with no Document falls back to the resource
        ' type's display name even if a resource is set.
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return IndexProperty.Resource.GetDefaultNameToDisplay()
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(ShortStackLcdScreenResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("LcdScreen")
    End Function

    Public Sub New()
      CreatePorts()
      Me.Width = 156
      ' The Reliability output is shown through the shared "ShortStack.Standard.Reliability"
      ' enumeration format, the same one the sunblind and light-sunblind blocks use.
      CType(Me.ReliabilityOutput, OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
    End Sub

    Protected Overrides Sub CreateProperties()
      ' AutoAssign is not changed here, unlike the generic floating output and the sunblind
      ' output.
      Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackLcdScreenResource)))
    End Sub

    Private Sub CreatePorts()
      OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
    End Sub

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.General
      End Get
    End Property

    'BLOCK"S RESOURCES DEFINITION
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return DirectCast(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        Return CInt(IndexProperty.Value)
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(ShortStackLcdScreenResource)
      End Get
    End Property

    'OUTPORTS
    <Browsable(False)> _
    Public ReadOnly Property ReliabilityOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Reliability"), OutputPort)
      End Get
    End Property

    Public Overrides ReadOnly Property RequiresAtLeastOneConnection() As Boolean
      Get
        ' The LCD block has no inputs and a single output, and returning False lets it stand in a
        ' diagram with nothing wired to it.
        Return False
      End Get
    End Property

    Public Overrides Function Clone() As Shape
      ' Same pattern as the other blocks: construct fresh, then copy shape properties onto the new
      ' instance.
      Dim lcd As New ShortStackLcdScreen
      CopyShapeProperties(lcd)
      Return lcd
    End Function

  End Class

  ''' <summary>
  ''' Defines a sunblind output shape
  ''' </summary>
  <Serializable, SinglePlatformRequirement("ShortStack"), SinglePlatformRequirement("Template:SunblindOutput"), ContextualHelp(424)> _
  Public Class ShortStackSunblindOutput
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IResourceDrivenContent

    <NonSerialized> _
    Private m_ResourceManagementEnabled As Boolean = True
    <NonSerialized> _
    Private m_BackupResourceIndex As Integer = -1
    <NonSerialized> _
    Private m_BackupName As String = String.Empty

    Private Property ISelfResourceManageable_ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

    ''' <summary>
    ''' CreatePorts must run before the format lines, which look up ports directly in OutputPorts by
    ''' name. Thirteen of the fourteen outputs get a format; the hidden Number output gets none.
    ''' </summary>
    Public Sub New()
      CreatePorts()
      Me.Width = 190
      ' Translation values and their feedback use percent, rotation values use angular degrees,
      ' and Runtime uses minutes.
      CType(Me.OutputPorts("Translation"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
      CType(Me.OutputPorts("TranslationFeedback"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.Percent)
      CType(Me.OutputPorts("TranslationOutOfService"), OutputPort).Format = New BooleanFormat
      CType(Me.OutputPorts("TranslationFault"), OutputPort).Format = New BooleanFormat
      CType(Me.OutputPorts("TranslationReliability"), OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
      CType(Me.OutputPorts("TranslationPriority"), OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")
      CType(Me.OutputPorts("Rotation"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesAngular)
      CType(Me.OutputPorts("RotationFeedback"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.DegreesAngular)
      CType(Me.OutputPorts("RotationOutOfService"), OutputPort).Format = New BooleanFormat
      CType(Me.OutputPorts("RotationFault"), OutputPort).Format = New BooleanFormat
      CType(Me.OutputPorts("RotationReliability"), OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Standard.Reliability")
      CType(Me.OutputPorts("RotationPriority"), OutputPort).Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("ShortStack.Controllers.Priority")
      CType(Me.OutputPorts("Runtime"), OutputPort).Format = New EngineeringUnitsFormat(EngineeringUnits.Minutes)
    End Sub

    ''' <summary>
    ''' Deserialization rebuilds the ports, defaults and visibility through CreatePorts, but not the
    ''' unit and enumeration formats or the width.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return IndexProperty.Resource.GetDefaultNameToDisplay()
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(ShortStackSunblindOutputResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("SunblindOutput")
    End Function

    Protected Overrides Sub CreateProperties()
      Properties.Add(New LimitedResourceProperty("Index", GetType(ShortStackSunblindOutputResource)))
      IndexProperty.AutoAssign = False
      ' Among the blocks shown, only the sunblind output enables AllowCustomBlockCopy on its Index
      ' property.
      IndexProperty.AllowCustomBlockCopy = True

    End Sub

    Private Sub CreatePorts()
      ' Four inputs and fourteen outputs; each input also takes a trailing integer argument (5, 4,
      ' 3, 2), which is passed as given.
      InputPorts.Add(New InputPort(Me, "Function", PortType.Numeric, False, 5))
      InputPorts.Add(New InputPort(Me, "Translation", PortType.Numeric, False, 4))
      InputPorts.Add(New InputPort(Me, "Rotation", PortType.Numeric, False, 3))
      InputPorts.Add(New InputPort(Me, "Trigger", PortType.Numeric, False, 2))
      OutputPorts.Add(New OutputPort(Me, "Translation", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "TranslationFeedback", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "TranslationOutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "TranslationFault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "TranslationReliability", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "TranslationPriority", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Rotation", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "RotationFeedback", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "RotationOutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "RotationFault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "RotationReliability", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "RotationPriority", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Runtime", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
      ' Unconnected defaults are 5.0 for Function, NaN for Translation and Rotation, and 0.0 for
      ' Trigger. Because these are set in CreatePorts, they also hold after deserialization.
      DirectCast(FunctionInput, InputPort).DefaultValue = New DefaultValueInfo(5.0)
      DirectCast(TranslationInput, InputPort).DefaultValue = New DefaultValueInfo(Double.NaN)
      DirectCast(RotationInput, InputPort).DefaultValue = New DefaultValueInfo(Double.NaN)
      DirectCast(TriggerInput, InputPort).DefaultValue = New DefaultValueInfo(0.0)
      ' The hidden ports are Trigger plus nine outputs (the out-of-service, fault, reliability and
      ' priority outputs for each axis, plus Number). This leaves three inputs and five outputs
      ' visible.
      TriggerInput.Visible = False
      TranslationOutOfServiceOutput.Visible = False
      TranslationFaultOutput.Visible = False
      TranslationReliabilityOutput.Visible = False
      TranslationPriorityOutput.Visible = False
      RotationOutOfServiceOutput.Visible = False
      RotationFaultOutput.Visible = False
      RotationReliabilityOutput.Visible = False
      RotationPriorityOutput.Visible = False
      NumberOutput.Visible = False
    End Sub

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        ' Placed in the Output category, whereas the generic floating output is under Generics and
        ' the LCD under General.
        Return BlockCategory.Output
      End Get
    End Property

    'INPORTS
    <Browsable(False)> _
    Public ReadOnly Property FunctionInput As InputPort
      Get
        Return DirectCast(InputPorts("Function"), InputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TranslationInput As InputPort
      Get
        Return DirectCast(InputPorts("Translation"), InputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property RotationInput As InputPort
      Get
        Return DirectCast(InputPorts("Rotation"), InputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TriggerInput As InputPort
      Get
        Return DirectCast(InputPorts("Trigger"), InputPort)
      End Get
    End Property

    'OUTPORTS
    <Browsable(False)> _
    Public ReadOnly Property TranslationOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Translation"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property RotationOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Rotation"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TranslationFeedbackOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("TranslationFeedback"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property RotationFeedbackOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("RotationFeedback"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property RuntimeOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Runtime"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property NumberOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("Number"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TranslationOutOfServiceOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("TranslationOutOfService"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TranslationFaultOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("TranslationFault"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TranslationPriorityOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("TranslationPriority"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property TranslationReliabilityOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("TranslationReliability"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property RotationOutOfServiceOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("RotationOutOfService"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property RotationFaultOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("RotationFault"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property RotationPriorityOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("RotationPriority"), OutputPort)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property RotationReliabilityOutput As OutputPort
      Get
        Return DirectCast(OutputPorts("RotationReliability"), OutputPort)
      End Get
    End Property

    'BLOCK"S RESOURCES DEFINITION
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return DirectCast(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        Return CInt(IndexProperty.Value)
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(ShortStackSunblindOutputResource)
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        ' Always False, so the port set stays exactly what CreatePorts builds.
        Return False
      End Get
    End Property

    Public Overrides Function Clone() As Shape
      Dim sunblind As New ShortStackSunblindOutput
      CopyShapeProperties(sunblind)
      Return sunblind
    End Function

    Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      ' The resource argument is ignored; whatever IndexProperty currently holds is released, and
      ' only after that is the name reset.
      IndexProperty.ReleaseResource()
      ResetName()
    End Sub

    Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
    End Sub

  End Class


End Namespace
