' Defines the diagram block for one BACnet light output, bound through its Index property to a
' BacnetLightOutputResource. The constructors build a fixed set of five inputs and ten outputs,
' hide the status ports and give each output a display format. Once a resource is bound,
' UpdateContent copies the resource's format onto Output and Feedback and shows the two DALI
' status ports only for DALI outputs. DeattachFromResource releases the binding and resets the
' name. Version "2" plus OnShapeVersionChanged reapply the DALI port formats when a version "1"
' block is upgraded.
#Region "Imports"

Imports System.ComponentModel

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.ContextualHelp

#End Region ' Imports

Namespace Shapes.Blocks.Bacnet

  <Serializable(), SinglePlatformRequirement("Bacnet"), SinglePlatformRequirement("Template:LightOutput"), ContextualHelp(ContextualHelpIDs.LightOutput)>
  Public Class BacnetLightOutput
    Inherits Block
    Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent

#Region "ISelfResourceManageable"

    ''' <summary>
    ''' The initializer runs in both constructors, so a block rebuilt by deserialization also starts
    ''' with resource management enabled, even though the field itself is not serialized.
    ''' </summary>
    <NonSerialized()>
    Private m_ResourceManagementEnabled As Boolean = True

#End Region ' ISelfResourceManageable

#Region "Constructors/Initializers"

    ''' <summary>
    ''' CreatePorts must run first, because every format assignment below finds its port by name and
    ''' fails if the port is not there yet.
    ''' </summary>
    Public Sub New()
      CreatePorts()

      ' Set the base width
      Me.Width = 160

      Me.OutputPorts("Fault").Format = New BooleanFormat()
      Me.OutputPorts("DaliFault").Format = New BooleanFormat()

      ' Set the appropriate enumeration format
      Me.OutputPorts("Reliability").Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")
      ' Enumeration formats come from the shared GeneralEnumerationManager by key, so Reliability
      ' and DaliReliability show different value sets even though both are numeric ports.
      Me.OutputPorts("DaliReliability").Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.DaliReliability")

      Me.OutputPorts("OutOfService").Format = New BooleanFormat

      Me.OutputPorts("Priority").Format = CustomEnumerations.GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")
      ' Runtime is the only output given engineering units here; Output and Feedback get their
      ' formats only in UpdateContent, once a resource is known.
      Me.OutputPorts("Runtime").Format = New EngineeringUnitsFormat(Network.Data.Units.EngineeringUnits.Minutes)
    End Sub

    ' Deserialization constructor
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      ' The base constructor restores the serialized state, and the ports are then added again.
      ' The formats set in the parameterless constructor are not repeated here.
      MyBase.New(info, context)

      CreatePorts()
    End Sub

    Protected Overrides Sub CreateProperties()
      ' Only one property is created, and both flags are set after it is added to Properties.
      ' AutoAssign is off, so a new block is not bound to a resource on its own;
      ' AllowCustomBlockCopy lets the index be copied with custom blocks.
      Dim indexProp As New LimitedResourceProperty("Index", GetType(BacnetLightOutputResource))
      Properties.Add(indexProp)

      indexProp.AutoAssign = False
      indexProp.AllowCustomBlockCopy = True
    End Sub

    Private Sub CreatePorts()
      ' The last argument does not follow the add order: Function is added second but gets 5, and
      ' Trigger is added fifth but gets 3.
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, True, 1))
      InputPorts.Add(New InputPort(Me, "Function", PortType.Numeric, False, 5))
      InputPorts.Add(New InputPort(Me, "DimmingDisabled", PortType.Numeric, False, 2))
      InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 4))
      InputPorts.Add(New InputPort(Me, "Trigger", PortType.Numeric, False, 3))

      ' The port shortcuts below look these ports up by these exact strings, so renaming a port
      ' here means renaming it in its shortcut as well.
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Feedback", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Runtime", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "OutOfService", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Fault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DaliFault", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "DaliReliability", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Numeric))

      ' These defaults apply to the inputs that are not connected; Input is the one input given no
      ' default here.
      Me.FunctionInput.DefaultValue = New DefaultValueInfo(7.0R)
      Me.PriorityInput.DefaultValue = New DefaultValueInfo(14.0R)
      Me.TriggerInput.DefaultValue = New DefaultValueInfo(0.0R)
      Me.DimmingDisabledInput.DefaultValue = New DefaultValueInfo(0.0R)

      ' Output is the only primary port. The status ports, Priority in and out, and Trigger start
      ' hidden but still exist and can be found by name.
      Me.OutputOutput.SetIsPrimary(True)
      Me.NumberOutput.Visible = False
      Me.OutOfServiceOutput.Visible = False
      Me.FaultOutput.Visible = False
      Me.ReliabilityOutput.Visible = False
      Me.DaliFaultOutput.Visible = False
      ' Both DALI ports start as program-only; UpdateContent lifts this only when the bound
      ' resource's output type is LightDALI.
      Me.DaliFaultOutput.SetProgramOnly(True)
      Me.DaliReliabilityOutput.Visible = False
      Me.DaliReliabilityOutput.SetProgramOnly(True)
      Me.PriorityInput.Visible = False
      Me.PriorityOutput.Visible = False
      Me.TriggerInput.Visible = False
    End Sub

#End Region ' Constructors/Initializers 

#Region "ProgrammaticName"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        ' Both a containing document and a bound resource are required; otherwise the generic
        ' display name of the resource type is used, as for a block not yet placed or bound.
        If Me.Document IsNot Nothing _
        AndAlso Me.IndexProperty.Resource IsNot Nothing Then
          Return Me.IndexProperty.Resource.GetDefaultNameToDisplay
        End If

        Return ResourceManager.GetResourceDisplayName(GetType(BacnetLightOutputResource))
      End Get
    End Property

#End Region ' ProgrammaticName

#Region "Image"

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return Shape.GetBlockImage("LightOutput")
    End Function

#End Region ' Image

#Region "Category"

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Output
      End Get
    End Property

#End Region ' Category

#Region "Port Shortcuts"

    <Browsable(False)>
    Public ReadOnly Property DimmingDisabledInput As InputPort
      Get
        ' Each shortcut casts the entry found by name, so it only works for names added in
        ' CreatePorts.
        Return CType(InputPorts("DimmingDisabled"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FunctionInput As InputPort
      Get
        Return CType(InputPorts("Function"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property InputInput As InputPort
      Get
        Return CType(InputPorts("Input"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PriorityInput As InputPort
      Get
        Return CType(InputPorts("Priority"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TriggerInput As InputPort
      Get
        Return CType(InputPorts("Trigger"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutputOutput As OutputPort
      Get
        Return CType(OutputPorts("Output"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FeedbackOutput As OutputPort
      Get
        Return CType(OutputPorts("Feedback"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RuntimeOutput As OutputPort
      Get
        Return CType(OutputPorts("Runtime"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput As OutputPort
      Get
        Return CType(OutputPorts("Number"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutOfServiceOutput As OutputPort
      Get
        Return CType(OutputPorts("OutOfService"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PriorityOutput As OutputPort
      Get
        Return CType(OutputPorts("Priority"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property FaultOutput As OutputPort
      Get
        Return CType(OutputPorts("Fault"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DaliFaultOutput As OutputPort
      Get
        Return CType(OutputPorts("DaliFault"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ReliabilityOutput As OutputPort
      Get
        Return CType(OutputPorts("Reliability"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property DaliReliabilityOutput As OutputPort
      Get
        Return CType(OutputPorts("DaliReliability"), OutputPort)
      End Get
    End Property

#End Region ' Port Shortcuts

#Region "Index"

    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        ' Properties("Index") exists only because CreateProperties added it.
        Return CType(Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        ' CInt turns a Nothing value into 0, so an unset index reads as 0.
        Return CInt(IndexProperty.Value)
      End Get
      Set(Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

#End Region ' Index

#Region "ISelfResourceManageable Implementation"

    <Browsable(False)>
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(BacnetLightOutputResource)
      End Get
    End Property

    ''' <summary>
    ''' Private, so only callers using the ISelfResourceManageable interface can read or set it.
    ''' </summary>
    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

#End Region

#Region "Dynamic Port Creation"

    <Browsable(False)>
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        ' Always False, so the port set is the fixed one built in CreatePorts.
        Return False
      End Get
    End Property

#End Region ' Dynamic Port Creation

#Region "Clone"

    ''' <summary>
    ''' The new instance runs the parameterless constructor, which gives it ports and formats;
    ''' CopyShapeProperties then copies this block's properties onto it.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      Dim s As New BacnetLightOutput

      CopyShapeProperties(s)

      Return s
    End Function

#End Region ' Clone

#Region "IResourceDrivenContent"

    Public Sub DeattachFromResource(ByVal resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource
      ' The binding is released first, so that ResetName no longer finds a bound resource.
      Me.IndexProperty.ReleaseResource()
      ResetName()
    End Sub

#End Region ' IResourceDrivenContent

#Region "IResourceDrivenContent Implementation"

    Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      ' A null resource leaves every port format unchanged.
      If resource IsNot Nothing Then
        Me.OutputPorts("Output").Format = resource.ResourceFormat
        Me.OutputPorts("Feedback").Format = resource.ResourceFormat

        ' The cast throws InvalidCastException for any other resource type. For a resource with
        ' OutputType LightDALI, isDaliOutput is True, and both DALI ports stop being program-only.
        Dim isDaliOutput = CType(resource, BacnetLightOutputResource).OutputType.Value = Common.LightAndSunblindOutputType.LightDALI
        Me.DaliFaultOutput.SetProgramOnly(Not isDaliOutput)
        Me.DaliReliabilityOutput.SetProgramOnly(Not isDaliOutput)
      End If
    End Sub

#End Region ' IResourceDrivenContent Implementation

    Protected Overrides Sub OnShapeVersionChanged(oldVersion As String)
      MyBase.OnShapeVersionChanged(oldVersion)

      ' Only the exact string "1" matches, and in that case the DALI formats from the current
      ' constructor are reapplied.
      If oldVersion = "1" Then
        OutputPorts("DaliFault").Format = New BooleanFormat
        OutputPorts("DaliReliability").Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.DaliReliability")
      End If
    End Sub

    <Browsable(False)>
    Public Overrides ReadOnly Property Version As String
      Get
        ' Raising this number means adding a matching case to OnShapeVersionChanged for blocks
        ' saved under the old number.
        Return "2"
      End Get
    End Property

  End Class ' BacnetLightOutput

End Namespace ' Braretix.Gpl.Model.Shapes.Blocks.Bacnet
