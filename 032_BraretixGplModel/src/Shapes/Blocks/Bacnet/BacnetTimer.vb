' Defines a diagram block for a BACnet timer whose display name, extra text and output units come
' from a timer resource chosen through the Index property. Both constructors run CreatePorts, so a
' new block and a deserialized one expose the same five named ports that the accessors look up.
' When the resource changes, UpdateContent gives the Output port an engineering unit matching the
' resource's time base, and ExtraInformation shows that time base with the count direction. A
' second limited-resource property, PersistentValueIndex, backs the Persist flag through its
' Enabled state.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet

Namespace Shapes.Blocks.Bacnet

  ''' <summary>
  ''' This block represents the bacnet component Timer.
  ''' http://desigo.sbt.siemens.com/4_Devices/BACnet%20Object%20Library/timer.htm
  ''' </summary>
  <System.Serializable()> _
  <SinglePlatformRequirement("Bacnet")> _
  <ContextualHelp(927)> _
  Public Class BacnetTimer
    Inherits Block
    Implements ISelfResourceManageable
    Implements ILimitedResource
    Implements IPersistentValue
    Implements IResourceDrivenContent
    Implements IDynamicIOBlock
#Region " Update data section "
    ''' <summary>
    ''' Not serialized, but VB runs this initializer in both constructors, so a loaded block also
    ''' starts with resource management switched on.
    ''' </summary>
    <System.NonSerialized()> _
    Private m_ResourceManagementEnabled As Boolean = True

#End Region

#Region " Property Accessors "
    Public Overrides ReadOnly Property ProgrammaticName() As String
      Get
        ' The Document check comes first, so a block outside any document always gets the generic
        ' resource-type name, even if an index is set.
        If Document IsNot Nothing AndAlso IndexProperty.Resource IsNot Nothing Then
          ' The cast holds because CreateProperties binds Index to BacnetTimerResource only.
          Return CType(IndexProperty.Resource(), BacnetTimerResource).GetDefaultNameToDisplay()
        Else
          Return ResourceManager.GetResourceDisplayName(GetType(BacnetTimerResource))
        End If
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return Shape.GetBlockImage("Timer")
    End Function
    Public Overrides ReadOnly Property Category() As BlockCategory
      Get
        Return BlockCategory.Time
      End Get
    End Property

    Public ReadOnly Property IndexProperty() As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        ' The "Index" key must match the name registered in CreateProperties; Index and
        ' ExtraInformation also go through this lookup.
        Return CType(Me.Properties("Index"), LimitedResourceProperty)
      End Get
    End Property
    Public Property Index() As Integer Implements ILimitedResource.Index
      Get
        Return IndexProperty.Value
      End Get
      Set(ByVal Value As Integer)
        IndexProperty.Value = Value
      End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ResourceType() As System.Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(BacnetTimerResource)
      End Get
    End Property
    ''' <summary>
    ''' Private, so the flag can only be read or changed through the ISelfResourceManageable
    ''' interface.
    ''' </summary>
    Private Property ResourceManagementEnabled() As Boolean Implements ISelfResourceManageable.ResourceManagementEnabled
      Get
        Return m_ResourceManagementEnabled
      End Get
      Set(ByVal Value As Boolean)
        m_ResourceManagementEnabled = Value
      End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property InitValueInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        ' Port accessors look ports up by the names given in CreatePorts, so a rename must change
        ' both places.
        Return CType(InputPorts("InitValue"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property ResetInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Reset"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property InputInput() As Global.Braretix.Gpl.Model.Shapes.Blocks.InputPort
      Get
        Return CType(InputPorts("Input"), InputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property OutputOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Output"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NumberOutput() As Global.Braretix.Gpl.Model.Shapes.Blocks.OutputPort
      Get
        Return CType(OutputPorts("Number"), OutputPort)
      End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property PersistentValueIndexProperty() As LimitedResourceProperty
      Get
        Return CType(Me.Properties("PersistentValueIndex"), LimitedResourceProperty)
      End Get
    End Property
    Friend ReadOnly Property PersistentValueIndex() As Integer Implements IPersistentValue.PersistentValueIndex
      Get
        Return PersistentValueIndexProperty.Value
      End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DefaultValue(False)> _
    <CompilationTrigger()> _
    Public Overloads Property Persist() As Boolean Implements IPersistentValue.Persist
      Get
        ' Persist does not store its own value; it mirrors whether the PersistentValueIndex
        ' resource property is enabled, so toggling it turns that property on or off.
        Return PersistentValueIndexProperty.Enabled
      End Get
      Set(ByVal value As Boolean)
        PersistentValueIndexProperty.Enabled = value
      End Set
    End Property

    Public Overrides ReadOnly Property ExtraInformation() As String
      Get
        ' Unlike ProgrammaticName, no Document check is made here; only a missing resource falls
        ' back to the base text.
        Dim resource As BacnetTimerResource = CType(IndexProperty.Resource(), BacnetTimerResource)
        If resource IsNot Nothing Then
          Dim directionDescription As String = Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(TimerDirection), resource.Direction.Value)
          Dim timeBase As String = Braretix.Shared.Tools.EnumTools.GetEnumMemberDescription(GetType(TimerBaseTime), resource.TimeBase.Value)

          ' Yields "<time base description> / <direction description>", with each part read from
          ' the enum member's description.
          Return String.Format("{0} / {1}", timeBase, directionDescription)
        End If
        Return MyBase.ExtraInformation
      End Get
    End Property

    Private ReadOnly Property UseDynamicPortCreation() As Boolean Implements IDynamicIOBlock.UseDynamicPortCreation
      Get
        ' False keeps the port set fixed to what CreatePorts builds.
        Return False
      End Get

    End Property
#End Region

#Region " Constructors "

    Public Sub New()
      MyBase.New()
      CreatePorts()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      ' Ports are rebuilt after the base deserialization so the named port lookups work on a
      ' loaded block.
      CreatePorts()
    End Sub

#End Region

#Region " Content Management "
    Protected Overrides Sub CreateProperties()
      Properties.Add(New LimitedResourceProperty("Index", GetType(BacnetTimerResource)))
      Properties.Add(New LimitedResourceProperty("PersistentValueIndex", GetType(PersistentValueResource), False, True))
    End Sub

    Private Sub CreatePorts()
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 3))
      InputPorts.Add(New InputPort(Me, "InitValue", PortType.Numeric, False, 1))
      InputPorts.Add(New InputPort(Me, "Reset", PortType.Numeric, False, 2))
      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric))
      OutputPorts.Add(New OutputPort(Me, "Number", PortType.Numeric))
      ' Output is the primary port, while InitValue and Number start hidden.
      OutputOutput.SetIsPrimary(True)
      InitValueInput.Visible = False
      NumberOutput.Visible = False
      InitValueInput.DefaultValue = New DefaultValueInfo(0)
      ' InitValue defaults to 0, and Reset is added to the ConditionalLinkedPorts of that default.
      InitValueInput.DefaultValue.ConditionalLinkedPorts.Add(ResetInput)
    End Sub

    Public Overrides Function Clone() As Shape
      Dim nc As New BacnetTimer

      ' The clone gets fresh ports from its own constructor; CopyShapeProperties then copies the
      ' shape settings onto it.
      CopyShapeProperties(nc)

      Return nc
    End Function

#End Region
#Region "IResourceDrivenContent Implementation"
    ''' <exclude/>
    Private Sub DeattachFromResource(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.DeattachFromResource

    End Sub

    ''' <exclude/>
    Private Sub UpdateContent(resource As Configuration.ConfigurableResource) Implements IResourceDrivenContent.UpdateContent
      If resource IsNot Nothing Then
        ' The unit is reset whenever there is no project, the project is not changing device
        ' platform, or Output has no format yet. So during a platform change, an existing format
        ' is kept.
        If Project Is Nothing OrElse Not Project.ChangingDevicePlatform OrElse OutputOutput.Format Is Nothing Then
          ' A time base outside these four cases leaves the Output format untouched; for example,
          ' Minutes maps to the Minutes engineering unit.
          Select Case CType(resource, BacnetTimerResource).TimeBase.Value
            Case TimerBaseTime.Seconds
              OutputOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Seconds)
            Case TimerBaseTime.Minutes
              OutputOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Minutes)
            Case TimerBaseTime.Hours
              OutputOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Hours)
            Case TimerBaseTime.Days
              OutputOutput.Format = New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.Days)
          End Select
        End If

      End If

    End Sub
#End Region
  End Class

End Namespace
