' Configures a PID loop object on a BACnet/IP network. Its tuning parameters, options, units and
' COV settings are named entries in the Properties collection, and each typed property casts one
' of those entries. When the resource is set up under a resource manager, it creates three
' companion analog value resources (input, setpoint and output) and links them with single
' ownership. Their indexes are derived from this loop's own index. Renames, input unit changes and
' index changes on the loop are then pushed to those companions, while ObjectUnit and
' ResourceFormat are kept in step through InternalSave and OnPropertyChanged.
Imports System.ComponentModel
Imports System.Drawing
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.IP
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP

''' <summary>
''' Represent the PID loop Resource.
''' </summary>
''' <remarks>This resource is used to implement a PID regulation.</remarks>
<ResourceConfigurationInfo("BacnetPid")>
<Description("Pid Loop")>
<ResourceBlockInfo(GetType(BacnetIPPidLoop))>
<ObjectXmlReader(GetType(BacnetIPPidResourceXmlReader))>
<ObjectXmlWriter(GetType(BacnetIPPidResourceXmlWriter))>
<Serializable>
<DefaultResourceMode(ResourceMode.IPNetwork)>
<IncludeInStatistics(True)>
Public Class BacnetIPPidResource
    Inherits BacnetIPObjectResource

    Implements ICovSubscribableObject

#Region "ICovSubscribableObject implementation"
    ''' <summary>
    ''' Returns Nothing when the entry is absent, unlike the public accessors, which index
    ''' Properties directly; it reads the same "CovMinSendTime" entry as the public CovMinSendTime
    ''' property.
    ''' </summary>
    Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
        Get
            Return If(Properties.Contains("CovMinSendTime"), DirectCast(Properties("CovMinSendTime"), ObjectProperty), Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Reads the same "CovPeriod" entry as the public CovPeriod property, which is written to XML
    ''' under the element name CovMaxSendTime.
    ''' </summary>
    Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
        Get
            Return If(Properties.Contains("CovPeriod"), DirectCast(Properties("CovPeriod"), ObjectProperty), Nothing)
        End Get
    End Property
#End Region

    Public Overrides ReadOnly Property ObjectType As ObjectType
        Get
            ' Loop is a Visual Basic keyword, so the enum member is bracketed; this resource
            ' always reports the Loop object type.
            Return ObjectType.[Loop]
        End Get
    End Property

    ''' <summary>
    ''' Pid Loop Input Unit
    ''' </summary>
    <DefaultValue(95)>
    <ValueRepresentation(ValueRepresentation.Code)>
    <DisplayName("Input unit")>
    <Category("Parameters")>
    <XmlElementName("ControlledVariableUnits")>
    Public ReadOnly Property InputUnit As GenericProperty(Of EngineeringUnits)
        Get
            ' Each typed accessor casts an entry added in InitializeProperties; the cast type must
            ' match the generic type used there, and reading an accessor before its entry is added
            ' fails at the lookup.
            Return DirectCast(Properties("InputUnit"), GenericProperty(Of EngineeringUnits))
        End Get
    End Property

    ''' <summary>
    ''' Pid Loop P Term (Proportional Term)
    ''' </summary>
    <DefaultValue(4)>
    <Range(0.001, Double.PositiveInfinity)>
    <NumericPrecision(3)>
    <DisplayName("Proportional band")>
    <Category("Parameters")>
    <XmlElementName("ProportionalConstant")>
    <Reportable(True, 100, "Proportional Band")>
    Public ReadOnly Property ProportionalBand As PropertyWithUnits(Of Single)
        Get
            ' Proportional band is added without a unit; its base units follow InputUnit, set in
            ' OnResourcePropertyChanged.
            Return DirectCast(Properties("ProportionalBand"), PropertyWithUnits(Of Single))
        End Get
    End Property

    ''' <summary>
    ''' Pid Loop I Term (Integral Term)
    ''' </summary>
    <DefaultValue(300)>
    <Range(0.0, Double.PositiveInfinity)>
    <DisplayName("Integral time")>
    <Category("Parameters")>
    <XmlElementName("IntegralConstant")>
    <Reportable(True, 90, "Integral Time")>
    Public ReadOnly Property IntegralTime As PropertyWithUnits(Of Single)
        Get
            Return DirectCast(Properties("IntegralTime"), PropertyWithUnits(Of Single))
        End Get
    End Property

    ''' <summary>
    ''' Pid Loop D Term (Derivative Term)
    ''' </summary>
    <DefaultValue(0)>
    <Range(0.0, Double.PositiveInfinity)>
    <DisplayName("Derivative time")>
    <Category("Parameters")>
    <XmlElementName("DerivativeConstant")>
    <Reportable(True, 80, "Derivative Time")>
    Public ReadOnly Property DerivativeTime As PropertyWithUnits(Of Single)
        Get
            Return DirectCast(Properties("DerivativeTime"), PropertyWithUnits(Of Single))
        End Get
    End Property

    ''' <summary>
    ''' Pid Loop Deadband
    ''' </summary>
    <DefaultValue(0)>
    <Range(0.0, Double.PositiveInfinity)>
    <DisplayName("Deadband")>
    <Category("Parameters")>
    <XmlElementName("LoopDeadband")>
    <Reportable(True, 70, "Deadband")>
    Public ReadOnly Property DeadBand As PropertyWithUnits(Of Single)
        Get
            Return DirectCast(Properties("DeadBand"), PropertyWithUnits(Of Single))
        End Get
    End Property

    ''' <summary>
    ''' Pid Loop Output Bias
    ''' </summary>
    <DefaultValue(0)>
    <Range(0.0, 100.0)>
    <Category("Parameters")>
    <Reportable(True, 60, "Bias")>
    Public ReadOnly Property Bias As PropertyWithUnits(Of Single)
        Get
            Return DirectCast(Properties("Bias"), PropertyWithUnits(Of Single))
        End Get
    End Property

    ''' <summary>
    ''' Pid Loop Ramp Time (0 - 65535s)
    ''' </summary>
    <Category("Parameters")>
    <Range(0.0, 65535.0)>
    <DisplayName("Ramp time")>
    <Reportable(True, 50, "Ramp Time")>
    Public Overridable ReadOnly Property RampTime As PropertyWithUnits(Of Integer)
        Get
            ' Stored as an Integer even though the declared range is given in doubles; the unit is
            ' seconds, fixed in InitializeProperties.
            Return DirectCast(Properties("RampTime"), PropertyWithUnits(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' Pid Loop Saturation Time (0 - 65535s)
    ''' </summary>
    <Category("Parameters")>
    <Range(0.0, 65535.0)>
    <DisplayName("Saturation time")>
    <Reportable(True, 40, "Saturation Time")>
    Public Overridable ReadOnly Property SaturationTime As PropertyWithUnits(Of Integer)
        Get
            Return DirectCast(Properties("SaturationTime"), PropertyWithUnits(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' Pid Loop Reverse Action
    ''' </summary>
    <Category("Options")>
    <DisplayName("Reverse action")>
    <XmlElementName("Action")>
    <Reportable(True, 30, "Reverse Action")>
    Public ReadOnly Property ReverseAction As GenericProperty(Of Boolean)
        Get
            Return DirectCast(Properties("ReverseAction"), GenericProperty(Of Boolean))
        End Get
    End Property

    ''' <summary>
    ''' Pid loop low limit enable
    ''' </summary>
    <Category("Options")>
    <XmlElementName("SaturationLowLimitEnable")>
    <DisplayName("Saturation low limit enabled")>
    <Reportable(True, 20, "Sat. Low Limit")>
    Public ReadOnly Property SaturationLowLimitEnabled As GenericProperty(Of Boolean)
        Get
            Return DirectCast(Properties("SaturationLowLimitEnabled"), GenericProperty(Of Boolean))
        End Get
    End Property

    ''' <summary>
    ''' Pid loop high limit enable
    ''' </summary>
    <Category("Options")>
    <XmlElementName("SaturationHighLimitEnable")>
    <DisplayName("Saturation high limit enabled")>
    <Reportable(True, 10, "Sat. High Limit")>
    Public ReadOnly Property SaturationHighLimitEnabled As GenericProperty(Of Boolean)
        Get
            Return DirectCast(Properties("SaturationHighLimitEnabled"), GenericProperty(Of Boolean))
        End Get
    End Property

    ''' <summary>
    ''' Resource Units (CV and all PV, SP, etc. associated with this PID
    ''' </summary>
    <DefaultValue(98)>
    <ValueRepresentation(ValueRepresentation.Code)>
    <XmlVisible(False)>
    <Operational(False, PropertyOperationState.Always)>
    <Category("BACnet Properties")>
    <DisplayName("Object unit")>
    Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
        Get
            Return DirectCast(Properties("ObjectUnit"), GenericProperty(Of EngineeringUnits))
        End Get
    End Property

    ''' <summary>
    ''' Get Or set the broadcast mode value (None, High limit, low limit, high&low limit). It's used to trigger an ValueChanged event for the Communication Broadcast Service
    ''' </summary>
    <DefaultValue(0)>
    <DisplayName("Broadcast mode")>
    <Category("BACnet Properties")>
    <ResourceDrivenUserTrigger(True)>
    <ValueRepresentation(ValueRepresentation.Code)>
    Public ReadOnly Property BroadcastMode As GenericProperty(Of BacnetIPNetworkValueBroadcastMode)
        Get
            Return DirectCast(Properties("BroadcastMode"), GenericProperty(Of BacnetIPNetworkValueBroadcastMode))
        End Get
    End Property

    ''' <summary>
    ''' BACnet COV Min Send Time Property
    ''' </summary>
    <DefaultValue(CType(5, Integer))>
    <Category("BACnet Properties")>
    <DisplayName("COV min send time")>
    Public Overridable ReadOnly Property CovMinSendTime As PropertyWithUnits(Of Integer)
        Get
            Return DirectCast(Properties("CovMinSendTime"), PropertyWithUnits(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' BACnet COV Period Property
    ''' </summary>
    <DefaultValue(600)>
    <Category("BACnet Properties")>
    <XmlElementName("CovMaxSendTime")>
    <DisplayName("COV max send time")>
    Public Overridable ReadOnly Property CovPeriod As PropertyWithUnits(Of Integer)
        Get
            Return DirectCast(Properties("CovPeriod"), PropertyWithUnits(Of Integer))
        End Get
    End Property

    ''' <summary>
    ''' BACnet COV Increment Property
    ''' </summary>
    <DefaultValue(5)>
    <Category("BACnet Properties")>
    <DisplayName("COV increment")>
    Public ReadOnly Property CovIncrement As PropertyWithUnits(Of Single)
        Get
            Return DirectCast(Properties("CovIncrement"), PropertyWithUnits(Of Single))
        End Get
    End Property

#Region "Resources Index"
    ''' <summary>
    ''' Companion index scheme: 10000 + Index * 10 + slot, with slot 0 for input, 1 for setpoint and
    ''' 2 for output; for example, Index 3 gives 10030, 10031 and 10032. These offsets must agree
    ''' with the ValueType values used in UpdateAssociatedObjectResourceIndex, because both derive
    ''' the same index.
    ''' </summary>
    Public ReadOnly Property InputResourceIndex
        Get
            Return 10000 + Index * 10 + 0
        End Get
    End Property

    Public ReadOnly Property SetpointResourceIndex
        Get
            Return 10000 + Index * 10 + 1
        End Get
    End Property

    Public ReadOnly Property OutputResourceIndex
        Get
            Return 10000 + Index * 10 + 2
        End Get
    End Property
#End Region

    ''' <summary>
    ''' TrendLog Image property
    ''' </summary>
    <Reportable(True, 500, "")>
    <XmlVisible(False)>
    <SerializableProperty(False)>
    <Browsable(False)>
    Public ReadOnly Property ReportableTrendLogImage As CustomGenericProperty(Of Image)
        Get
            ' The value is computed on each read by the lambda registered in InitializeProperties;
            ' it is excluded from XML, serialization and the property browser.
            Return DirectCast(Properties("ReportableTrendLogImage"), CustomGenericProperty(Of Image))
        End Get
    End Property

    Public Overrides ReadOnly Property SummarizedObjectIdentification As String
        Get
            ' Gives a 1-based label from the 0-based index, so Index 0 displays as "PID1".
            Return "PID" & (Index + 1)
        End Get
    End Property


#Region "Constructor"
    Public Sub New(index As Integer)
        MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Deserialization constructor required by the Serializable attribute; it only forwards to the
    ''' base.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region

    ''' <summary>
    ''' The base setup runs first, then the companions are created, because SetupSubResources
    ''' depends on ResourceManager and on this loop's name and units.
    ''' </summary>
    Protected Overrides Sub InternalSetupResource()
        MyBase.InternalSetupResource()
        SetupSubResources()
    End Sub

#Region "Associated AnalogValue Created/Removed"
    ''' <summary>
    ''' Creates the three companions only when this loop has no relation of that type, so calling
    ''' setup again does not duplicate them.
    ''' </summary>
    Private Sub SetupSubResources()
        ' With no resource manager, no companions exist, and the three Get...Resource functions
        ' also return Nothing.
        If ResourceManager Is Nothing Then
            Return
        End If

        Dim relations = ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPPidAnalogValueResource))
        ' All-or-nothing check: if even one companion relation exists, none of the three is
        ' recreated.
        If relations.Count = 0 Then
            Dim resource As BacnetIPPidAnalogValueResource = DirectCast(ResourceManager.CreateInactiveResource(GetType(BacnetIPPidAnalogValueResource), InputResourceIndex), BacnetIPPidAnalogValueResource)
            ' The suffix is appended to the loop's name, for example "Loop1" becomes "Loop1
            ' Input"; the rename logic later keeps this suffix when the loop is renamed.
            resource.ObjectName.Value = Me.ObjectName.Value & " Input"
            resource.ObjectUnit.Value = InputUnit.Value
            resource.ValueType.Value = IPPidLoopObjectValueType.Input
            resource.Save()
            ' SingleOwnership is the relationship type that the rename loop in
            ' OnResourcePropertyChanged filters on.
            ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.SingleOwnership)

            resource = DirectCast(ResourceManager.CreateInactiveResource(GetType(BacnetIPPidAnalogValueResource), SetpointResourceIndex), BacnetIPPidAnalogValueResource)
            resource.ObjectName.Value = Me.ObjectName.Value & " Setpoint"
            resource.ObjectUnit.Value = InputUnit.Value
            resource.ValueType.Value = IPPidLoopObjectValueType.Setpoint
            resource.Save()
            ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.SingleOwnership)

            resource = DirectCast(ResourceManager.CreateInactiveResource(GetType(BacnetIPPidAnalogValueResource), OutputResourceIndex), BacnetIPPidAnalogValueResource)
            resource.ObjectName.Value = Me.ObjectName.Value & " Output"
            ' The output companion takes the loop's ObjectUnit, while the input and setpoint
            ' companions take InputUnit.
            resource.ObjectUnit.Value = ObjectUnit.Value
            resource.ValueType.Value = IPPidLoopObjectValueType.Output
            resource.Save()
            ResourceManager.AddRelation(Me, resource, ResourceRelationshipType.SingleOwnership)
        End If
    End Sub

    ''' <summary>
    ''' Finds the companion by its computed index rather than through the relation, so the result
    ''' depends on the companion's index still following the scheme maintained by
    ''' UpdateAssociatedObjectResourceIndex.
    ''' </summary>
    Public Function GetInputResource() As BacnetIPPidAnalogValueResource
        Return If(ResourceManager Is Nothing, Nothing, DirectCast(ResourceManager.GetResourceInfo(GetType(BacnetIPPidAnalogValueResource), InputResourceIndex), BacnetIPPidAnalogValueResource))
    End Function

    Public Function GetSetpointResource() As BacnetIPPidAnalogValueResource
        Return If(ResourceManager Is Nothing, Nothing, DirectCast(ResourceManager.GetResourceInfo(GetType(BacnetIPPidAnalogValueResource), SetpointResourceIndex), BacnetIPPidAnalogValueResource))
    End Function

    Public Function GetOutputResource() As BacnetIPPidAnalogValueResource
        Return If(ResourceManager Is Nothing, Nothing, DirectCast(ResourceManager.GetResourceInfo(GetType(BacnetIPPidAnalogValueResource), OutputResourceIndex), BacnetIPPidAnalogValueResource))
    End Function

#End Region

    ''' <summary>
    ''' Initialize properties not in the schema
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        ' Base properties are registered first; the typed accessors used below need every entry in
        ' this method to be added before they are read.
        MyBase.InitializeProperties()

        ' Entries are appended in the order added here, and that order determines their order in
        ' Properties.
        Properties.Add(New GenericProperty(Of BacnetIPNetworkValueBroadcastMode)(Me, "BroadcastMode"))
        ' Both COV timing values are in seconds and are frozen further down.
        Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovMinSendTime", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
        Properties.Add(New PropertyWithUnits(Of Integer)(Me, "CovPeriod", UnitsManager.GetUnit(EngineeringUnits.Seconds)))
        ' COV increment starts without a unit; like the proportional band and deadband, its base
        ' unit follows InputUnit.
        Properties.Add(New PropertyWithUnits(Of Single)(Me, "CovIncrement"))

        Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "ObjectUnit"))
        Properties.Add(New GenericProperty(Of EngineeringUnits)(Me, "InputUnit"))

        Properties.Add(New PropertyWithUnits(Of Single)(Me, "ProportionalBand"))
        ' Time parameters are in seconds and Bias is in percent; these units are fixed at
        ' creation.
        Properties.Add(New PropertyWithUnits(Of Single)(Me, "IntegralTime", EngineeringUnits.Seconds))
        Properties.Add(New PropertyWithUnits(Of Single)(Me, "DerivativeTime", EngineeringUnits.Seconds))
        Properties.Add(New PropertyWithUnits(Of Single)(Me, "DeadBand"))
        Properties.Add(New PropertyWithUnits(Of Single)(Me, "Bias", EngineeringUnits.Percent))
        Properties.Add(New PropertyWithUnits(Of Integer)(Me, "RampTime", EngineeringUnits.Seconds))
        Properties.Add(New PropertyWithUnits(Of Integer)(Me, "SaturationTime", EngineeringUnits.Seconds))

        Properties.Add(New GenericProperty(Of Boolean)(Me, "ReverseAction"))
        Properties.Add(New GenericProperty(Of Boolean)(Me, "SaturationLowLimitEnabled"))
        Properties.Add(New GenericProperty(Of Boolean)(Me, "SaturationHighLimitEnabled"))

        ' The lambda runs on each read and yields the trend log image only while trending is
        ' enabled, otherwise Nothing.
        Properties.Add(New CustomGenericProperty(Of Image)(Me, "ReportableTrendLogImage", Function()
                                                                                              If TrendLogEnabled Then
                                                                                                  Return IPResource.TrendLogImage
                                                                                              End If
                                                                                              Return Nothing
                                                                                          End Function))

        ' Moves Tags to one slot before the image entry's current position; the image entry is
        ' added last, so this places Tags near the end of the list.
        Properties.MoveItemToIndex(Me.Tags, Properties.IndexOf(ReportableTrendLogImage) - 1)

        'Do not make the conversion when units change.
        CovMinSendTime.FreezeUnits = True
        ' Freezing must follow the Adds above, because each typed accessor looks up an entry that
        ' must already exist.
        CovPeriod.FreezeUnits = True
        IntegralTime.FreezeUnits = True
        DerivativeTime.FreezeUnits = True
        Bias.FreezeUnits = True
        RampTime.FreezeUnits = True
        SaturationTime.FreezeUnits = True
        DeadBand.FreezeUnits = True
        ProportionalBand.FreezeUnits = True
        CovIncrement.FreezeUnits = True

        ' Trending properties are initialized after the parameter entries, so they are added after
        ' them in Properties.
        InitializeTrendingProperties()

        ' Commits the freshly created properties as the resource's current state.
        Save()
    End Sub

#Region "On Property Changed/Added/Removed"
    Protected Overrides Sub InternalSave()
        MyBase.InternalSave()
        ' Derives the display format from ObjectUnit; UnitsNoUnits clears the format instead of
        ' building one.
        If ObjectUnit.Value <> EngineeringUnits.UnitsNoUnits Then
            ResourceFormat = New EngineeringUnitsFormat(UnitsManager.GetUnit(Me.ObjectUnit.Value))
        Else
            ResourceFormat = Nothing
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' This is the reverse of InternalSave: a new EngineeringUnitsFormat writes its unit id
        ' back to ObjectUnit. Ids above 255 are skipped and leave ObjectUnit unchanged; for
        ' example, a format with id 98 sets ObjectUnit to 98 and saves it.
        If e.PropertyName = "ResourceFormat" AndAlso TypeOf (e.NewValue) Is EngineeringUnitsFormat Then
            Dim format As EngineeringUnitsFormat = DirectCast(e.NewValue, EngineeringUnitsFormat)
            If format.Units.Id <= 255 Then
                Me.ObjectUnit.Value = format.Units.Id
                Me.ObjectUnit.Save()
            End If
        End If
    End Sub

    Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
        MyBase.OnResourcePropertyChanged(e)
        ' On a loop rename, each owned companion whose name starts with the old loop name gets
        ' that prefix replaced and keeps the rest. For example, with an old name of "AHU PID" and
        ' a new name of "Boiler PID", "AHU PID Setpoint" becomes "Boiler PID Setpoint". Companion
        ' names that no longer start with the old name are left as they are.
        If e.Property Is ObjectName Then

            'Auto rename associated AnalogValue
            If ResourceManager IsNot Nothing Then
                Dim relations As List(Of ResourceRelationship) = ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPPidAnalogValueResource))
                For Each relation As ResourceRelationship In relations
                    If relation.Type = ResourceRelationshipType.SingleOwnership Then
                        Dim resource As BacnetIPPidAnalogValueResource = DirectCast(relation.ToResource, BacnetIPPidAnalogValueResource)
                        ' The old name comes from the event arguments, because ObjectName already
                        ' holds the new value at this point.
                        Dim oldName As String = CStr(e.OldValue)
                        If resource.ObjectName.Value.StartsWith(oldName) Then
                            resource.ObjectName.Value = Me.ObjectName.Value & resource.ObjectName.Value.Substring(oldName.Length)
                            resource.ObjectName.Save()
                        End If
                    End If
                Next
            End If
        ElseIf e.Property Is InputUnit Then
            ' When the input unit changes, the proportional band, deadband and COV increment take
            ' it as their base unit; UnitsNoUnits clears their base units instead.
            If Me.InputUnit.Value <> Braretix.Network.Data.Units.EngineeringUnits.UnitsNoUnits Then
                ProportionalBand.SetBaseUnits(UnitsManager.GetUnit(Me.InputUnit.Value))
                DeadBand.SetBaseUnits(UnitsManager.GetUnit(Me.InputUnit.Value))
                CovIncrement.SetBaseUnits(UnitsManager.GetUnit(Me.InputUnit.Value))
            Else
                ProportionalBand.SetBaseUnits(Nothing)
                DeadBand.SetBaseUnits(Nothing)
                CovIncrement.SetBaseUnits(Nothing)
            End If
            ' Only the setpoint and input companions follow InputUnit; the output companion keeps
            ' the ObjectUnit it was created with. Unlike the rename path, the new unit is not
            ' saved here.
            Dim resource As BacnetIPPidAnalogValueResource = GetSetpointResource()
            If resource IsNot Nothing Then
                resource.ObjectUnit.Value = InputUnit.Value
            End If
            resource = GetInputResource()
            If resource IsNot Nothing Then
                resource.ObjectUnit.Value = InputUnit.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Change resource index
    ''' </summary>
    Protected Overrides Sub NotifyRelationAdded(relation As ResourceRelationship)
        ' Every newly related companion is first moved to its scheme index. It is then given its
        ' default display name, except during deserialization, so names loaded from storage are
        ' kept.
        MyBase.NotifyRelationAdded(relation)
        If TypeOf (relation.ToResource) Is BacnetIPPidAnalogValueResource Then
            UpdateAssociatedObjectResourceIndex(Index, DirectCast(relation.ToResource, BacnetIPPidAnalogValueResource))

            If Not InDeserializationProcess Then
                relation.ToResource.Name = relation.ToResource.GetDefaultNameToDisplay
            End If
        End If
    End Sub

#End Region

#Region "Index Management"
    ''' <summary>
    ''' Update resources index
    ''' </summary>
    Private Sub UpdateResourcesIndex(ownerIndex As Integer)
        ' Applies the index scheme to every companion of this type related to this loop, whatever
        ' the relationship type.
        Dim relations As List(Of ResourceRelationship) = ResourceManager.GetRelationsAsSource(Me, GetType(BacnetIPPidAnalogValueResource))
        For Each relation As ResourceRelationship In relations
            UpdateAssociatedObjectResourceIndex(ownerIndex, DirectCast(relation.ToResource, BacnetIPPidAnalogValueResource))
        Next
    End Sub

    Private Sub UpdateAssociatedObjectResourceIndex(ownerIndex As Integer, resource As BacnetIPPidAnalogValueResource)
        ' The slot comes from the companion's ValueType, for example an owner index of 4 and a
        ' value of 2 give 10042. The resource manager is only called when the index actually
        ' differs.
        Dim resourceIndex As Integer = 10000 + ownerIndex * 10 + resource.ValueType.Value
        If resource.Index <> resourceIndex Then
            ResourceManager.ChangeResourceIndex(resource, resourceIndex, False)
        End If
    End Sub

    ''' <summary>
    ''' After the base has handled the change, the companions follow the new owner index; for
    ''' example, moving from 2 to 5 moves 10020 through 10022 to 10050 through 10052.
    ''' </summary>
    Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
        MyBase.OnIndexChanged(oldIndex, newIndex)

        UpdateResourcesIndex(newIndex)
    End Sub
#End Region
End Class
End Namespace
