' Models a diagram block tied to one network value resource, which is chosen through a
' limited-resource Index property. Both constructors build a fixed port set through CreatePorts,
' and at first only the Output port is shown. When the resource changes, UpdateContent passes it
' to UpdatePortsVisibility, which shows, hides or marks program-only ports from the resource's
' direction bits, its operation and its trend-log flag. The resource also supplies the block's
' programmatic name and its extra caption text, and without one both fall back to generic values.
' Port accessors find ports by name, so CreatePorts must run before any accessor is used.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Info

Namespace Shapes.Blocks.IP

  ''' <summary>
  ''' Binds to a BacnetIPNetworkValueResource through the Index property that CreateProperties
  ''' registers, and takes its name, caption and port layout from that resource.
  ''' </summary>
  <Serializable, SinglePlatformRequirement("IP.Bacnet"), ContextualHelp(ContextualHelpId.BacnetIpNetworkValue)>
  Public Class BacnetIPNetworkValue
    Inherits CollapsibleBlock
    Implements ISelfResourceManageable, ILimitedResource, IResourceDrivenContent
    '#########################################################################################################################
#Region "Properties"

    '*********************************************************************
    '   PROTECTED READ-ONLY PROPERTY NAME:
    '      ProgrammaticName
    '
    '   DESCRIPTION:
    '      Returns the name that will be used to name the global variable.
    '*********************************************************************
    <NonSerialized()> Private m_ResourceManagementEnabled As Boolean = True

    ''' <summary>
    ''' Uses the assigned resource's own display name only when the block sits in a document and
    ''' Index has a resource. Otherwise it returns the generic display name of the resource type, so
    ''' an unassigned or detached block still has a name.
    ''' </summary>
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          Return DirectCast(IndexProperty.Resource, BacnetIPNetworkValueResource).GetDefaultNameToDisplay
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(BacnetIPNetworkValueResource))
        End If

      End Get
    End Property

#End Region 'Properties
    '#########################################################################################################################

#Region " InternalGetImage() "

    Protected Overrides Function InternalGetImage() As Image
      Return GetBlockImage("NetworkValue")
    End Function

#End Region ' InternalGetImage()

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.Variable
      End Get
    End Property

    ''' <summary>
    ''' Reads back the property that CreateProperties registers under the key "Index", so the two
    ''' key strings must stay identical.
    ''' </summary>
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return DirectCast(Me.Properties("Index"), LimitedResourceProperty)
      End Get
    End Property

    ''' <summary>
    ''' Integer view of the Index property: the getter converts its value with CInt and the setter
    ''' writes straight through to the same property.
    ''' </summary>
    Public Property Index() As Integer Implements ILimitedResource.Index
      Get
        Return CInt(IndexProperty.Value)
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property

#Region "Ports"
#Region "Input"

    ''' <summary>
    ''' Each port accessor finds its port by the name given in CreatePorts, and Browsable(False)
    ''' keeps it out of the property grid. Renaming a port means changing both strings.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property TriggerInput As InputPort
      Get
        Return Me.InputPorts("Trigger")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property PriorityInput As InputPort
      Get
        Return Me.InputPorts("Priority")
      End Get
    End Property

    <Browsable(False)>
    Public Overridable ReadOnly Property InputInput As InputPort
      Get
        Return Me.InputPorts("Input")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property TriggerTrendLogInput As InputPort
      Get
        Return Me.InputPorts("TriggerTrendLog")
      End Get
    End Property

#End Region 'Input

#Region "Output"

    <Browsable(False)>
    Public ReadOnly Property OutputOutput As OutputPort
      Get
        Return Me.OutputPorts("Output")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property NumberOutput As OutputPort
      Get
        Return Me.OutputPorts("Number")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property StatusOutput As OutputPort
      Get
        Return Me.OutputPorts("Status")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property UpdateOutput As OutputPort
      Get
        Return Me.OutputPorts("Update")
      End Get
    End Property

    ''' <summary>
    ''' Shares the name "Priority" with PriorityInput, but the two live in separate input and output
    ''' collections, so the lookups do not collide.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property PriorityOutput As OutputPort
      Get
        Return Me.OutputPorts("Priority")
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ReliabilityOutput As OutputPort
      Get
        Return Me.OutputPorts("Reliability")
      End Get
    End Property

#End Region 'Output
#End Region 'Ports

#Region "Resource"

    ''' <summary>
    ''' Overridable. CreateProperties hands this type to the Index property, so it decides which
    ''' resources the block can bind to.
    ''' </summary>
    Public Overridable ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(BacnetIPNetworkValueResource)
      End Get
    End Property

    ''' <summary>
    ''' Backed by a NonSerialized field that VB initializes to True in every constructor, including
    ''' the deserialization one, so a loaded block starts with resource management enabled whatever
    ''' it held before saving.
    ''' </summary>
    Private Property ResourceManagementEnabled As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(ByVal value As Boolean)
        m_ResourceManagementEnabled = value
      End Set
    End Property

#End Region 'Resource

    ''' <summary>
    ''' Uses TryCast, so with no resource, or a resource of another type, the base text is returned.
    ''' Example: an operation description D and a remote device object name N give "D N". With no
    ''' remote device the result is just D.
    ''' </summary>
    Public Overrides ReadOnly Property ExtraInformation As String
      Get
        Dim resource = TryCast(IndexProperty.Resource, BacnetIPNetworkValueResource)
        If resource IsNot Nothing Then
          Dim operation = EnumTools.GetEnumMemberDescription(GetType(BacnetIPNetworkValueOperation), resource.Operation.Value)
          If resource.GetRemoteDeviceResource IsNot Nothing Then
            'Display remote device node name
            Return operation & " " & resource.GetRemoteDeviceResource.ObjectName.Value
          Else
            Return operation
          End If
        Else
          Return MyBase.ExtraInformation
        End If
      End Get
    End Property

    ''' <summary>
    ''' Reports False, so the block keeps the fixed port set built by CreatePorts.
    ''' </summary>
    Public ReadOnly Property UseDynamicPortCreation As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' CreatePorts must come before the Status and Update format assignments, because those
    ''' accessors find their ports by name.
    ''' </summary>
    Public Sub New()
      Me.Width = 144

      CreatePorts()

      StatusOutput.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Controllers.NetworkValueStatus")
      UpdateOutput.Format = New BooleanFormat
    End Sub

    ''' <summary>
    ''' Rebuilds the fixed port set after the base constructor has restored the serialized state, so
    ''' the named port accessors work on a loaded block.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                      ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)

      CreatePorts()
    End Sub

    ''' <summary>
    ''' Adds the Index property, typed by ResourceType, after the base properties. IndexProperty and
    ''' Index both depend on this entry.
    ''' </summary>
    Protected Overrides Sub CreateProperties()
      MyBase.CreateProperties()

      Properties.Add(New LimitedResourceProperty("Index", ResourceType))
    End Sub

    ''' <summary>
    ''' Adds four numeric inputs and six numeric outputs, then leaves only Output visible and
    ''' primary. UpdatePortsVisibility later changes this from the resource. Priority and
    ''' Reliability outputs get their enumeration formats here, and Status and Update get theirs in
    ''' the public constructor.
    ''' </summary>
    Private Sub CreatePorts()
      'InputPorts
      InputPorts.Add(New InputPort(Me, "Priority", PortType.Numeric, False, 1))
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 2))
      InputPorts.Add(New InputPort(Me, "Trigger", PortType.Numeric, False, 3))
      InputPorts.Add(New InputPort(Me, "TriggerTrendLog", PortType.Numeric, False, 4))

      'Output Ports
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Status", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))

      OutputPorts.Add(New OutputPort(Me, "Priority", PortType.Numeric) With {.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Priority")})
      OutputPorts.Add(New OutputPort(Me, "Reliability", PortType.Numeric) With {.Format = GeneralEnumerationManager.Instance.GetEnumerationFormat("Bacnet.Standard.Reliability")})

      OutputOutput.SetIsPrimary(True)
      InputInput.Visible = False
      PriorityInput.Visible = False
      NumberOutput.Visible = False
      TriggerInput.Visible = False
      StatusOutput.Visible = False
      UpdateOutput.Visible = False
      PriorityOutput.Visible = False
      ReliabilityOutput.Visible = False

      ' The trend-log trigger starts hidden and program-only, and UpdatePortsVisibility clears
      ' program-only when the resource generates a trend log.
      TriggerTrendLogInput.Visible = False
      TriggerTrendLogInput.SetProgramOnly(True)

      'Set a default value for the Priority
      PriorityInput.DefaultValue = New DefaultValueInfo(16.0)
      'This default value only applies if Input is not linked.
      PriorityInput.DefaultValue.ConditionalLinkedPorts.Add(Me.InputInput)
    End Sub

    ''' <summary>
    ''' Builds the copy through the public constructor, so it has its ports and formats before
    ''' CopyShapeProperties copies the shape properties onto it.
    ''' </summary>
    Public Overrides Function Clone() As Shape
      Dim clonedShape = New BacnetIPNetworkValue
      CopyShapeProperties(clonedShape)
      Return clonedShape
    End Function

    ''' <summary>
    ''' Detaching a resource leaves this block unchanged.
    ''' </summary>
    Public Sub DeattachFromResource(resource As ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

    End Sub

    ''' <summary>
    ''' A Nothing resource passes DirectCast as Nothing and is then ignored by
    ''' UpdatePortsVisibility. Any other resource is expected to be a BacnetIPNetworkValueResource.
    ''' </summary>
    Public Sub UpdateContent(resource As ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      UpdatePortsVisibility(DirectCast(resource, BacnetIPNetworkValueResource))
    End Sub

    Private Sub UpdatePortsVisibility(resource As BacnetIPNetworkValueResource)
      If resource IsNot Nothing Then
        ' Captures the block's state before the program-only flags change and restores it
        ' afterwards. Output and Input visibility is assigned only after Restore, so those two
        ' values are the ones that stand.
        Dim MyBlockState = New BlockState(Me)
        ' Direction is tested as bit flags. A direction holding both Read and Write makes both
        ' values True: Output, Input and the Priority input are then all shown.
        Dim IsReadable As Boolean = (resource.Direction And BacnetIPNetworkValueDirection.Read) = BacnetIPNetworkValueDirection.Read
        Dim IsWritable As Boolean = (resource.Direction And BacnetIPNetworkValueDirection.Write) = BacnetIPNetworkValueDirection.Write

        OutputOutput.SetIsPrimary(IsReadable)
        OutputOutput.SetProgramOnly(Not IsReadable)
        InputInput.SetProgramOnly(Not IsWritable)
        ' For a writable direction the Priority input is shown and not program-only. For a
        ' read-only direction it is program-only and hidden.
        PriorityInput.SetProgramOnly(Not IsWritable)
        PriorityInput.Visible = IsWritable

        ' The Priority and Reliability outputs are usable in the diagram only for the RemoteObject
        ' operation. Every other operation makes them program-only.
        PriorityOutput.SetProgramOnly(Not (resource.Operation.Value = BacnetIPNetworkValueOperation.RemoteObject))
        ReliabilityOutput.SetProgramOnly(Not (resource.Operation.Value = BacnetIPNetworkValueOperation.RemoteObject))

        MyBlockState.Restore(Me)
        OutputOutput.Visible = IsReadable
        InputInput.Visible = IsWritable
        ' The trend-log trigger input is program-only unless the resource has trend-log generation
        ' turned on.
        TriggerTrendLogInput.SetProgramOnly(Not resource.GenerateTrendLogProperty.Value)
      End If
    End Sub

  End Class

End Namespace
