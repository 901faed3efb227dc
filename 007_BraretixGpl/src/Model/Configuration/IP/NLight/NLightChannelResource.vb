' Models an nLight channel as a configurable IP resource, and keeps its selection properties,
' their editor attributes and its linked BACnet object resources consistent. Each property is
' registered by name in InitializeProperties and read back through a typed getter.
' OnResourcePropertyChanged handles every edit. It sets m_ManualChange and sends the change to a
' handler per property; the handlers recompute the read-only, operational, range and category
' attributes and announce that the computed UniqueId has changed. The object resources are found
' through relations that have this channel as their source. Their indices are derived from this
' channel's index and are recomputed when that index or the relations change. Sync status flows
' from the channel to its objects in SetInSyncStatus.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Model.Compilation
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Model.Configuration.IP.NLight
    <Serializable>
    <Description("nLight Channel")>
    <DefaultResourceMode(ResourceMode.IP Or ResourceMode.Configurable Or ResourceMode.Executable Or ResourceMode.Exportable)>
    <ResourceConfigurationInfo("NLightChannel")>
    <ResourceBlockInfo(GetType(NLightChannel))>
    <ObjectXmlReader(GetType(NLightChannelResourceXmlReader))>
    Public Class NLightChannelResource

        Inherits IPResource

        Implements INLightResource
        Implements INLightObjectResourceOwner

        ''' <summary>
        ''' Upper bound of the ChannelNumber range attribute when ChannelMode is Global, giving the
        ''' range 1..255.
        ''' </summary>
        Public Const MaxNumberOfGlobalChannels As Integer = 255
        ''' <summary>
        ''' Upper bounds of the ChannelNumber range in Local mode for the Local gateway and First
        ''' bridge types; a SpecificBridge gets no range at all.
        ''' </summary>
        Public Const MaxNumberOfLocalChannelsForLocalGateway As Integer = 16
        Public Const MaxNumberOfLocalChannelsForFirstBridge As Integer = 16

        ''' <summary>
        ''' Upper bounds of the ZoneId range for each gateway type; RefreshZoneIdRangeAttribute
        ''' always uses 1 as the lower bound.
        ''' </summary>
        Public Const MaxNumberOfPortForLocalGateway As Integer = 3
        Public Const MaxNumberOfPortForFirstBridge As Integer = 8
        Public Const MaxNumberOfPortForSpecificBridge As Integer = 65534

        ''' <summary>
        ''' Reset removes an attribute from its property; Assign adds one computed from the current
        ''' property values.
        ''' </summary>
        Private Enum AttributeAction As Integer
            Reset = 0
            Assign = 1
        End Enum

        ''' <summary>
        ''' Not serialized, so it is False after deserialization. It is True while a property change
        ''' is being handled or an object read is in progress. That stops nested changes from being
        ''' handled again and stops relation changes from moving the sync status.
        ''' </summary>
        <NonSerialized>
        Private m_ManualChange As Boolean

        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False)>
        Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                ' The key must match the name used when the property is registered in
                ' InitializeProperties, or this cast gets the wrong entry.
                Return CType(Properties("ObjectName"), ReflectionMemberProperty(Of String))
            End Get
        End Property

        <Category("Configuration")>
        <DefaultValue(0)>
        Public ReadOnly Property ModeProperty As GenericProperty(Of NLightResourceConfigurationMode) Implements INLightResource.ModeProperty
            Get
                ' Mode decides every ReadOnly attribute: in Auto mode all the selection properties
                ' and Label become read-only.
                Return CType(Properties("Mode"), GenericProperty(Of NLightResourceConfigurationMode))
            End Get
        End Property

        <Category("Configuration")>
        <DisplayName("Status")>
        <ReadOnlyProperty(True)>
        <BindableProperty(False)>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        <DefaultValue(0)>
        <Reportable(True)>
        Public ReadOnly Property InSyncStatusProperty As GenericProperty(Of NLightConfigurationInSyncStatus) Implements INLightResource.InSyncStatusProperty
            Get
                ' Not serialized and not shown in XML, so the status is rebuilt at run time
                ' through SetInSyncStatus and not read back from storage.
                Return CType(Properties("InSyncStatus"), GenericProperty(Of NLightConfigurationInSyncStatus))
            End Get
        End Property

        <Category("Selection")>
        <DisplayName("Channel mode")>
        <Reportable(True)>
        Public ReadOnly Property ChannelMode As GenericProperty(Of NLightChannelMode)
            Get
                ' Local or Global here decides which of gateway, zone and channel number are
                ' operational, what the Reportable properties return, and how uniqueness is
                ' checked.
                Return CType(Properties("ChannelMode"), GenericProperty(Of NLightChannelMode))
            End Get
        End Property

        <Category("Selection")>
        <DisplayName("Channel type")>
        <DefaultValue(2)>
        <CustomEnumProvider("OnGetChannelTypes", False, True, True)>
        <Reportable(True)>
        Public ReadOnly Property ChannelType As GenericProperty(Of NLightChannelType)
            Get
                ' The editor list comes from OnGetChannelTypes; a change rebuilds the channel's
                ' BACnet features through UpdateFeatures.
                Return CType(Properties("ChannelType"), GenericProperty(Of NLightChannelType))
            End Get
        End Property

        <Category("Selection")>
        <DisplayName("Device type")>
        <CustomEnumProvider("OnGetGatewayTypes", False, True)>
        Public ReadOnly Property GatewayType As GenericProperty(Of NLightChannelGatewayType)
            Get
                ' The editor list comes from OnGetGatewayTypes, which leaves out the Local member.
                Return CType(Properties("GatewayType"), GenericProperty(Of NLightChannelGatewayType))
            End Get
        End Property

        <Browsable(False)>
        <DisplayName("Device type")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True)>
        Public ReadOnly Property ReportableGatewayType As CustomGenericProperty(Of String)
            Get
                ' Computed on read by a lambda from InitializeProperties: the gateway type
                ' description when ChannelMode is Local, else an empty string.
                Return CType(Properties("ReportableGatewayType"), CustomGenericProperty(Of String))
            End Get
        End Property

        <Category("Selection")>
        <DisplayName("Device ID")>
        <[Shared].Properties.XmlElementName("HexID")>
        <DefaultValue("00000000")>
        <MaxLength(8)>
        <CustomValidator("OnValidateGatewayId")>
        <RegexValidator("^[A-Fa-f0-9]{0,8}$", "Invalid hexadecimal string")>
        <Operational(False)>
        Public ReadOnly Property GatewayId As GenericProperty(Of String)
            Get
                ' Checked against the regex and OnValidateGatewayId, and rewritten to eight
                ' uppercase hex digits by OnGatewayIdChanged.
                Return CType(Properties("GatewayId"), GenericProperty(Of String))
            End Get
        End Property

        <Browsable(False)>
        <DisplayName("Device ID")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True)>
        Public ReadOnly Property ReportableGatewayId As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("ReportableGatewayId"), CustomGenericProperty(Of String))
            End Get
        End Property

        <Category("Selection")>
        <DisplayName("Zone (port)")>
        <[Shared].Properties.XmlElementName("ZoneID")>
        <DefaultValue(1)>
        Public ReadOnly Property ZoneId As GenericProperty(Of Integer)
            Get
                ' The allowed range depends on GatewayType through RefreshZoneIdRangeAttribute.
                Return CType(Properties("ZoneId"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)>
        <DisplayName("Zone (port)")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True)>
        Public ReadOnly Property ReportableZoneId As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("ReportableZoneId"), CustomGenericProperty(Of String))
            End Get
        End Property

        <Category("Selection")>
        <DisplayName("Channel number")>
        <DefaultValue(1)>
        Public ReadOnly Property ChannelNumber As GenericProperty(Of UInteger)
            Get
                ' The range depends on ChannelMode and GatewayType. It is forced to 0 when Label
                ' changes in Global mode.
                Return CType(Properties("ChannelNumber"), GenericProperty(Of UInteger))
            End Get
        End Property

        <Browsable(False)>
        <DisplayName("Channel number")>
        <SerializableProperty(False)>
        <XmlVisible(False)>
        <Reportable(True)>
        Public ReadOnly Property ReportableChannelNumber As CustomGenericProperty(Of String)
            Get
                Return CType(Properties("ReportableChannelNumber"), CustomGenericProperty(Of String))
            End Get
        End Property

        <Category("nLight Properties")>
        <Reportable(True)>
        Public ReadOnly Property Label As GenericProperty(Of String)
            Get
                ' Its category and read-only flag follow ChannelMode. A non-empty label also
                ' becomes the generated resource name.
                Return CType(Properties("Label"), GenericProperty(Of String))
            End Get
        End Property

        <Category("Selection")>
        <DisplayName("Unique Id")>
        <Operational(False)>
        Public ReadOnly Property UniqueId As CustomGenericProperty(Of String)
            Get
                ' Has no stored value: each read calls OnGetUniqueId. Changes are therefore
                ' announced by hand in NotifyUniqueIdValueChanged.
                Return CType(Properties("UniqueId"), CustomGenericProperty(Of String))
            End Get
        End Property

        <Browsable(False)>
        <Category("General")>
        <DisplayName("Global unique identifier")>
        <ReadOnlyProperty(True)>
        Public ReadOnly Property GlobalUniqueIdentifier As GenericProperty(Of String)
            Get
                ' The default is a new GUID written as 32 uppercase hex digits with no dashes.
                Return CType(Properties("GlobalUniqueIdentifier"), GenericProperty(Of String))
            End Get
        End Property

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#Region "Serialization"

        ''' <summary>
        ''' ShouldHandleChange and ShouldHandleAttributes both return False during deserialization,
        ''' so no handler has set the attributes. They are applied once here from the restored
        ''' values.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)
            RefreshAttributes(AttributeAction.Assign)
        End Sub

#End Region

#Region "Resource relations"

        ''' <summary>
        ''' Acts only on relations from this channel to a BACnet object resource, and never during
        ''' deserialization. The new object is given an index derived from this channel's index.
        ''' </summary>
        Protected Overrides Sub NotifyRelationAdded(ByVal relation As ResourceRelationship)
            If Not InDeserializationProcess AndAlso Me Is relation.FromResource AndAlso TypeOf relation.ToResource Is NLightBacnetObjectResource Then
                UpdateObjectsResourceIndex(CType(relation.ToResource, NLightBacnetObjectResource))

                UpdateResourceDrivenUsers()

                ' Changes made inside a handled property change or an object read leave the status
                ' alone; other additions make the channel and its objects Unconfirmed.
                If Not m_ManualChange Then
                    SetInSyncStatus(NLightConfigurationInSyncStatus.Unconfirmed)
                End If
            End If
            MyBase.NotifyRelationAdded(relation)
        End Sub

        ''' <summary>
        ''' Removing an object does not change any index. An InSync or PartiallyInSync channel is
        ''' recomputed by SetInSyncStatus(InSync), so removing the last object that is out of sync
        ''' can raise PartiallyInSync to InSync.
        ''' </summary>
        Protected Overrides Sub NotifyRelationRemoved(ByVal relation As ResourceRelationship)
            If Not InDeserializationProcess AndAlso Me Is relation.FromResource AndAlso TypeOf relation.ToResource Is NLightBacnetObjectResource Then
                UpdateResourceDrivenUsers()

                If Not m_ManualChange Then
                    If InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.InSync OrElse InSyncStatusProperty.Value = NLightConfigurationInSyncStatus.PartiallyInSync Then
                        SetInSyncStatus(NLightConfigurationInSyncStatus.InSync)
                    End If
                End If
            End If
            MyBase.NotifyRelationRemoved(relation)
        End Sub

#End Region

#Region "Resource Index"

        ''' <summary>
        ''' Object indices embed this channel's index, so every linked object is renumbered after
        ''' the channel moves.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)

            UpdateAssociatedObjectsResourceIndex()

            UpdateResourceDrivenUsers()
        End Sub

        Private Sub UpdateAssociatedObjectsResourceIndex()
            For Each associatedObjectResource As NLightBacnetObjectResource In GetObjects()
                UpdateObjectsResourceIndex(associatedObjectResource)
            Next
        End Sub

        ''' <summary>
        ''' Identifiers are 1-based and resource indices 0-based, hence the +1 before composing and
        ''' the -1 after. The pole number is passed only for pole feature resources; otherwise it is
        ''' null.
        ''' </summary>
        Private Sub UpdateObjectsResourceIndex(ByVal objectResource As NLightBacnetObjectResource)
            Dim poleNumber As Integer? = New Integer?

            If TypeOf objectResource Is INLightPoleFeatureResource Then
                poleNumber = CType(objectResource, INLightPoleFeatureResource).PoleNumberProperty.Value
            End If
            ' For example, a channel at Index 4 passes device number 5, and the composed
            ' identifier minus 1 becomes the object's index.
            Dim newIndex As Integer = NLightObjectIdentifierHelper.ComposeObjectIdentifier(Index + 1, objectResource.Feature, poleNumber) - 1

            ' ChangeResourceIndex is called only when the index really differs, which avoids
            ' needless moves when this runs for every object.
            If objectResource.Index <> newIndex Then
                objectResource.ResourceManager.ChangeResourceIndex(objectResource, newIndex)
            End If
        End Sub

        ''' <summary>
        ''' Reverses the composition in UpdateObjectsResourceIndex. It decomposes objectIndex + 1
        ''' and compares the device number with Index + 1, so a device number of 5 matches the
        ''' channel at Index 4. A failed decomposition or any exception gives False.
        ''' </summary>
        Public Function CanBeAssociatedToObjectResourceIndex(ByVal objectIndex As Integer) As Boolean
            Dim deviceNumber As Integer = Nothing
            Dim feature As NLightFeature = Nothing
            Dim poleNumber As Integer? = New Integer?

            Try
                If NLightObjectIdentifierHelper.DecomposeObjectIdentifier(objectIndex + 1, deviceNumber, feature, poleNumber) Then
                    Return deviceNumber = Index + 1
                End If
            Catch ex As Exception
            End Try
            Return False
        End Function

#End Region

#Region "Setup"

        ''' <summary>
        ''' Strips every managed attribute for the length of a batch update. ShouldHandleAttributes
        ''' returns False while InUpdate, so handlers do not add them back halfway through.
        ''' </summary>
        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()

            RefreshAttributes(AttributeAction.Reset)
        End Sub

        ''' <summary>
        ''' Applies all attributes again from the final values once the batch is done.
        ''' </summary>
        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()

            RefreshAttributes(AttributeAction.Assign)
        End Sub

        ''' <summary>
        ''' Registration order sets the order of Properties. The names given here are the keys the
        ''' typed getters look up.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' ObjectName goes just before ObjectDescription instead of at the end of the list.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Properties.Add(New GenericProperty(Of NLightResourceConfigurationMode)(Me, "Mode"))
            Properties.Add(New GenericProperty(Of NLightConfigurationInSyncStatus)(Me, "InSyncStatus"))
            Properties.Add(New GenericProperty(Of NLightChannelMode)(Me, "ChannelMode"))
            Properties.Add(New GenericProperty(Of NLightChannelType)(Me, "ChannelType"))
            Properties.Add(New GenericProperty(Of NLightChannelGatewayType)(Me, "GatewayType"))
            ' The Reportable lambdas run on each read, so they always reflect the current
            ' ChannelMode and source values.
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableGatewayType", Function() If(ChannelMode.Value = NLightChannelMode.Local, EnumTools.GetEnumMemberDescription(GetType(NLightChannelGatewayType), GatewayType.Value), String.Empty)))
            Properties.Add(New GenericProperty(Of String)(Me, "GatewayId"))
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableGatewayId", Function() If(ChannelMode.Value = NLightChannelMode.Local, GatewayId.Value, String.Empty)))
            Properties.Add(New GenericProperty(Of Integer)(Me, "ZoneId"))
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableZoneId", Function() If(ChannelMode.Value = NLightChannelMode.Local, ZoneId.Value, String.Empty)))
            Properties.Add(New GenericProperty(Of UInteger)(Me, "ChannelNumber"))
            Properties.Add(New CustomGenericProperty(Of String)(Me, "ReportableChannelNumber", Function() If(ChannelMode.Value = NLightChannelMode.Local, ChannelNumber.Value, String.Empty)))
            Properties.Add(New GenericProperty(Of String)(Me, "Label"))
            Properties.Add(New CustomGenericProperty(Of String)(Me, "UniqueId", AddressOf OnGetUniqueId))
            Properties.Add(New GenericProperty(Of String)(Me, "GlobalUniqueIdentifier", Guid.NewGuid().ToString("N").ToUpper()))

            ' Resetting the name gives an empty string, which OnObjectNameChanged replaces with a
            ' generated name.
            ObjectName.PropertyResetValue = String.Empty

            Save()
        End Sub

        ''' <summary>
        ''' Only new resources build their feature objects from the default channel type; existing
        ''' ones keep the object relations they already have.
        ''' </summary>
        Protected Overrides Sub InternalSetupResource()
            MyBase.InternalSetupResource()

            If IsNew Then
                UpdateFeatures()
            End If
        End Sub

        ''' <summary>
        ''' Skips changes made while another change or a read is being handled, events whose value
        ''' did not actually change, and changes during deserialization.
        ''' </summary>
        Protected Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean
            If m_ManualChange Then Return False
            If Not e.RootEvent.ValueChanged Then Return False
            If InDeserializationProcess Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Attribute refreshes are skipped during deserialization and batch updates, because
        ''' OnDeserializationProcessCompleted and EndUpdate apply all attributes afterwards.
        ''' </summary>
        Protected Function ShouldHandleAttributes() As Boolean
            If InDeserializationProcess Then Return False
            If InUpdate Then Return False
            Return True
        End Function

        ''' <summary>
        ''' m_ManualChange is set before dispatch. Writes made by the handlers, and relation changes
        ''' from UpdateFeatures, are then neither handled again nor allowed to touch the sync
        ''' status. Finally clears the flag even if a handler throws, and the base class is always
        ''' notified.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If ShouldHandleChange(e) Then
                m_ManualChange = True
                Try
                    ' Select Case True runs only the first branch whose property matches the
                    ' changed property by reference.
                    Select Case True
                        Case e.RootEvent.Property Is ObjectName
                            OnObjectNameChanged(e)
                        Case e.RootEvent.Property Is ModeProperty
                            OnModeChanged(e)
                        Case e.RootEvent.Property Is GatewayType
                            OnGatewayTypeChanged(e)
                        Case e.RootEvent.Property Is GatewayId
                            OnGatewayIdChanged(e)
                        Case e.RootEvent.Property Is ChannelMode
                            OnChannelModeChanged(e)
                        Case e.RootEvent.Property Is ChannelType
                            OnChannelTypeChanged(e)
                        Case e.RootEvent.Property Is ChannelNumber
                            OnChannelNumberChanged(e)
                        Case e.RootEvent.Property Is ZoneId
                            OnZoneIdChanged(e)
                        Case e.RootEvent.Property Is Label
                            OnLabelChanged(e)
                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If
            MyBase.OnResourcePropertyChanged(e)
        End Sub


        ''' <summary>
        ''' An emptied name is replaced by the label or, if there is no label, by the default
        ''' display name.
        ''' </summary>
        Private Sub OnObjectNameChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If String.IsNullOrEmpty(CStr(e.RootEvent.NewValue)) Then
                Name = GetGeneratedResourceName()
            End If
        End Sub

        ''' <summary>
        ''' Recomputes the read-only flags. Auto mode locks every selection property, and Label also
        ''' stays locked while ChannelMode is Local.
        ''' </summary>
        Private Sub OnModeChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If ShouldHandleAttributes() Then
                RefreshChannelModeReadOnlyAttribute(AttributeAction.Assign)
                RefreshChannelTypeReadOnlyAttribute(AttributeAction.Assign)
                RefreshGatewayTypeReadOnlyAttribute(AttributeAction.Assign)
                RefreshGatewayIdReadOnlyAttribute(AttributeAction.Assign)
                RefreshZoneIdReadOnlyAttribute(AttributeAction.Assign)
                RefreshChannelNumberReadOnlyAttribute(AttributeAction.Assign)
                RefreshLabelReadOnlyAttribute(AttributeAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Gateway type decides whether GatewayId is operational and which zone and channel number
        ''' ranges apply. The UniqueId notice is outside the guard, so it is sent even during batch
        ''' updates.
        ''' </summary>
        Private Sub OnGatewayTypeChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If ShouldHandleAttributes() Then
                RefreshGatewayIdOperationalAttribute(AttributeAction.Assign)
                RefreshZoneIdRangeAttribute(AttributeAction.Assign)
                RefreshChannelNumberRangeAttribute(AttributeAction.Assign)
            End If
            NotifyUniqueIdValueChanged()
        End Sub

        ''' <summary>
        ''' An empty value falls back to the default. A valid hex value is parsed and rewritten as
        ''' eight uppercase digits, so "a1f" becomes "00000A1F". Anything else is left for
        ''' validation to reject. m_ManualChange keeps this write from re-entering the handler.
        ''' </summary>
        Private Sub OnGatewayIdChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If String.IsNullOrEmpty(CStr(e.NewValue)) Then
                GatewayId.FastSetValue(GatewayId.DefaultValue)
            ElseIf IsHexadecimal(CStr(e.NewValue)) Then
                GatewayId.FastSetValue(Integer.Parse(CStr(e.NewValue), Globalization.NumberStyles.AllowHexSpecifier).ToString("X8"))
            End If
            NotifyUniqueIdValueChanged()
        End Sub

        ''' <summary>
        ''' Switching between Local and Global changes which properties are operational, both range
        ''' attributes, and the Label's read-only flag and category.
        ''' </summary>
        Private Sub OnChannelModeChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If ShouldHandleAttributes() Then
                RefreshGatewayTypeOperationalAttribute(AttributeAction.Assign)
                RefreshGatewayIdOperationalAttribute(AttributeAction.Assign)
                RefreshZoneIdOperationalAttribute(AttributeAction.Assign)
                RefreshZoneIdRangeAttribute(AttributeAction.Assign)
                RefreshChannelNumberOperationalAttribute(AttributeAction.Assign)
                RefreshChannelNumberRangeAttribute(AttributeAction.Assign)
                RefreshLabelReadOnlyAttribute(AttributeAction.Assign)
                RefreshLabelCategoryAttribute(AttributeAction.Assign)
            End If
            NotifyUniqueIdValueChanged()
        End Sub

        ''' <summary>
        ''' The channel type decides which BACnet feature objects the channel owns, so they are
        ''' rebuilt before UniqueId is announced.
        ''' </summary>
        Private Sub OnChannelTypeChanged(ByVal e As ResourcePropertyChangedEventArgs)
            UpdateFeatures()
            NotifyUniqueIdValueChanged()
        End Sub

        Private Sub OnChannelNumberChanged(ByVal e As ResourcePropertyChangedEventArgs)
            NotifyUniqueIdValueChanged()
        End Sub

        Private Sub OnZoneIdChanged(ByVal e As ResourcePropertyChangedEventArgs)
            NotifyUniqueIdValueChanged()
        End Sub

        ''' <summary>
        ''' Only Global channels react: ChannelNumber is reset to 0 and UniqueId is announced again.
        ''' In Local mode a label edit changes nothing here.
        ''' </summary>
        Private Sub OnLabelChanged(ByVal e As ResourcePropertyChangedEventArgs)
            If ChannelMode.Value = NLightChannelMode.Global Then
                ChannelNumber.FastSetValue(0)
                NotifyUniqueIdValueChanged()
            End If
        End Sub

        ''' <summary>
        ''' In Manual mode any change to the identifying values sets the channel and its channel
        ''' objects to Unconfirmed. UniqueId is then notified explicitly because it has no stored
        ''' value to change.
        ''' </summary>
        Private Sub NotifyUniqueIdValueChanged()
            If ModeProperty.Value = NLightResourceConfigurationMode.Manual Then
                SetInSyncStatus(NLightConfigurationInSyncStatus.Unconfirmed)
            End If

            UniqueId.NotifyValueChanged(UniqueId, Nothing)
        End Sub

#End Region

#Region "Property Attributes"

        ''' <summary>
        ''' Covers every attribute the change handlers touch, so Reset followed by Assign returns
        ''' the whole set to a state that matches the current values.
        ''' </summary>
        Private Sub RefreshAttributes(ByVal action As AttributeAction)
            RefreshChannelModeAttributes(action)
            RefreshChannelTypeAttributes(action)
            RefreshChannelNumberAttributes(action)
            RefreshGatewayTypeAttributes(action)
            RefreshGatewayIdAttributes(action)
            RefreshZoneIdAttributes(action)
            RefreshLabelAttributes(action)
        End Sub

        Private Sub RefreshChannelModeAttributes(ByVal action As AttributeAction)
            RefreshChannelModeReadOnlyAttribute(action)
        End Sub

        Private Sub RefreshChannelTypeAttributes(ByVal action As AttributeAction)
            RefreshChannelTypeReadOnlyAttribute(action)
        End Sub

        Private Sub RefreshChannelNumberAttributes(ByVal action As AttributeAction)
            RefreshChannelNumberOperationalAttribute(action)
            RefreshChannelNumberReadOnlyAttribute(action)
            RefreshChannelNumberRangeAttribute(action)
        End Sub

        Private Sub RefreshGatewayTypeAttributes(ByVal action As AttributeAction)
            RefreshGatewayTypeOperationalAttribute(action)
            RefreshGatewayTypeReadOnlyAttribute(action)
        End Sub

        Private Sub RefreshGatewayIdAttributes(ByVal action As AttributeAction)
            RefreshGatewayIdReadOnlyAttribute(action)
            RefreshGatewayIdOperationalAttribute(action)
        End Sub

        Private Sub RefreshZoneIdAttributes(ByVal action As AttributeAction)
            RefreshZoneIdReadOnlyAttribute(action)
            RefreshZoneIdOperationalAttribute(action)
            RefreshZoneIdRangeAttribute(action)
        End Sub

        Private Sub RefreshLabelAttributes(ByVal action As AttributeAction)
            RefreshLabelCategoryAttribute(action)
            RefreshLabelReadOnlyAttribute(action)
        End Sub

        ''' <summary>
        ''' All the ReadOnly refreshers follow the same pattern: Reset removes the attribute, and
        ''' Assign adds one whose flag is True in Auto mode.
        ''' </summary>
        Private Sub RefreshChannelModeReadOnlyAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    ChannelMode.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Case AttributeAction.Assign
                    ChannelMode.AddAttribute(New ReadOnlyPropertyAttribute(ModeProperty.Value = NLightResourceConfigurationMode.Auto))
            End Select
        End Sub

        Private Sub RefreshChannelTypeReadOnlyAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    ChannelType.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Case AttributeAction.Assign
                    ChannelType.AddAttribute(New ReadOnlyPropertyAttribute(ModeProperty.Value = NLightResourceConfigurationMode.Auto))
            End Select
        End Sub

        Private Sub RefreshGatewayTypeReadOnlyAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    GatewayType.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Case AttributeAction.Assign
                    GatewayType.AddAttribute(New ReadOnlyPropertyAttribute(ModeProperty.Value = NLightResourceConfigurationMode.Auto))
            End Select
        End Sub

        Private Sub RefreshGatewayIdReadOnlyAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    GatewayId.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Case AttributeAction.Assign
                    GatewayId.AddAttribute(New ReadOnlyPropertyAttribute(ModeProperty.Value = NLightResourceConfigurationMode.Auto))
            End Select
        End Sub

        Private Sub RefreshZoneIdReadOnlyAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    ZoneId.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Case AttributeAction.Assign
                    ZoneId.AddAttribute(New ReadOnlyPropertyAttribute(ModeProperty.Value = NLightResourceConfigurationMode.Auto))
            End Select
        End Sub

        Private Sub RefreshChannelNumberReadOnlyAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    ChannelNumber.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Case AttributeAction.Assign
                    ChannelNumber.AddAttribute(New ReadOnlyPropertyAttribute(ModeProperty.Value = NLightResourceConfigurationMode.Auto))
            End Select
        End Sub

        ''' <summary>
        ''' Label is read-only in Auto mode and also whenever ChannelMode is Local.
        ''' </summary>
        Private Sub RefreshLabelReadOnlyAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    Label.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Case AttributeAction.Assign
                    Label.AddAttribute(New ReadOnlyPropertyAttribute(ModeProperty.Value = NLightResourceConfigurationMode.Auto OrElse ChannelMode.Value = NLightChannelMode.Local))
            End Select
        End Sub

        ''' <summary>
        ''' The Operational flags feed ValidateProperty, which skips properties marked
        ''' non-operational. Here GatewayType counts only in Local mode.
        ''' </summary>
        Private Sub RefreshGatewayTypeOperationalAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    GatewayType.RemoveAttribute(Of OperationalAttribute)()
                Case AttributeAction.Assign
                    GatewayType.AddAttribute(New OperationalAttribute(ChannelMode.Value = NLightChannelMode.Local))
            End Select
        End Sub

        ''' <summary>
        ''' GatewayId is operational only for a Local channel on a SpecificBridge; otherwise its
        ''' value is not validated.
        ''' </summary>
        Private Sub RefreshGatewayIdOperationalAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    GatewayId.RemoveAttribute(Of OperationalAttribute)()
                Case AttributeAction.Assign
                    GatewayId.AddAttribute(New OperationalAttribute(ChannelMode.Value = NLightChannelMode.Local AndAlso GatewayType.Value = NLightChannelGatewayType.SpecificBridge))
            End Select
        End Sub

        ''' <summary>
        ''' ZoneId takes part only in Local mode.
        ''' </summary>
        Private Sub RefreshZoneIdOperationalAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    ZoneId.RemoveAttribute(Of OperationalAttribute)()
                Case AttributeAction.Assign
                    ZoneId.AddAttribute(New OperationalAttribute(ChannelMode.Value = NLightChannelMode.Local))
            End Select
        End Sub

        ''' <summary>
        ''' ChannelNumber is operational only in Local mode; the Global range is still set by
        ''' RefreshChannelNumberRangeAttribute.
        ''' </summary>
        Private Sub RefreshChannelNumberOperationalAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    ChannelNumber.RemoveAttribute(Of OperationalAttribute)()
                Case AttributeAction.Assign
                    ChannelNumber.AddAttribute(New OperationalAttribute(ChannelMode.Value = NLightChannelMode.Local))
            End Select
        End Sub

        ''' <summary>
        ''' The range follows GatewayType whatever the ChannelMode. For example, First allows ports
        ''' 1..8, and an unrecognised type removes the range.
        ''' </summary>
        Private Sub RefreshZoneIdRangeAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    ZoneId.RemoveAttribute(Of RangeAttribute)()
                Case AttributeAction.Assign
                    Select Case GatewayType.Value
                        Case NLightChannelGatewayType.Local
                            ZoneId.AddAttribute(New RangeAttribute(1, MaxNumberOfPortForLocalGateway))
                        Case NLightChannelGatewayType.First
                            ZoneId.AddAttribute(New RangeAttribute(1, MaxNumberOfPortForFirstBridge))
                        Case NLightChannelGatewayType.SpecificBridge
                            ZoneId.AddAttribute(New RangeAttribute(1, MaxNumberOfPortForSpecificBridge))
                        Case Else
                            ZoneId.RemoveAttribute(Of RangeAttribute)()
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Global gives 1..255. Local gives 1..16 for the Local and First gateway types and no
        ''' range for SpecificBridge or any other type.
        ''' </summary>
        Private Sub RefreshChannelNumberRangeAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    ChannelNumber.RemoveAttribute(Of RangeAttribute)()
                Case AttributeAction.Assign
                    If ChannelMode.Value = NLightChannelMode.Local Then
                        Select Case GatewayType.Value
                            Case NLightChannelGatewayType.Local
                                ChannelNumber.AddAttribute(New RangeAttribute(1, MaxNumberOfLocalChannelsForLocalGateway))
                            Case NLightChannelGatewayType.First
                                ChannelNumber.AddAttribute(New RangeAttribute(1, MaxNumberOfLocalChannelsForFirstBridge))
                            Case NLightChannelGatewayType.SpecificBridge
                                ChannelNumber.RemoveAttribute(Of RangeAttribute)()
                            Case Else
                                ChannelNumber.RemoveAttribute(Of RangeAttribute)()
                        End Select
                    Else
                        ChannelNumber.AddAttribute(New RangeAttribute(1, MaxNumberOfGlobalChannels))
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' In Global mode Label moves to the Selection category, next to the other properties that
        ''' identify the channel there.
        ''' </summary>
        Private Sub RefreshLabelCategoryAttribute(ByVal action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    Label.RemoveAttribute(Of CategoryAttribute)()
                Case AttributeAction.Assign
                    If ChannelMode.Value = NLightChannelMode.Global Then
                        Label.AddAttribute(New CategoryAttribute("Selection"))
                    Else
                        Label.AddAttribute(New CategoryAttribute("nLight Properties"))
                    End If
            End Select
        End Sub

#End Region

#Region "General Methods"

        ''' <summary>Get the generated resource name</summary>
        Public Function GetGeneratedResourceName() As String
            ' An empty or null label falls back to GetDefaultNameToDisplay.
            Return If(Not String.IsNullOrEmpty(Label.Value), Label.Value, GetDefaultNameToDisplay())
        End Function

        ''' <summary>
        ''' Get the resource type given the corresponding nLight bacnet object device resource name
        ''' </summary>
        Public Function GetNLightBacnetObjectResourceTypeFromDeviceResourceName(ByVal deviceResourceName As String) As Type
            ' Maps a device resource name to its resource type by exact, case-sensitive
            ' comparison; any other name falls through to the exception.
            Select Case deviceResourceName
                Case "nLightChannelOnline"
                    Return GetType(NLightChannelOnlineResource)
                Case "nLightChannelActiveLoad"
                    Return GetType(NLightChannelActiveLoadResource)
                Case "nLightChannelDimOutputLvl"
                    Return GetType(NLightChannelDimmingOutputLevelResource)
                Case "nLightChannelOccupied"
                    Return GetType(NLightChannelOccupiedResource)
                Case "nLightChannelRelayState"
                    Return GetType(NLightChannelRelayStateResource)
                Case "nLightChannelPhotoInhibit"
                    Return GetType(NLightChannelPhotocellInhibitResource)
            End Select

            Throw New InvalidConfigurationException($"Unknown nLight channel resource type of '{deviceResourceName}'")
        End Function

        ''' <summary>
        ''' Switch channels get the relay state and dim level features, Occupancy the occupied
        ''' feature and Photocell the photocell inhibit feature. Any other type passes an empty list
        ''' to the helper.
        ''' </summary>
        Private Sub UpdateFeatures()
            Select Case ChannelType.Value
                Case NLightChannelType.Switch
                    Dim features As List(Of NLightFeature) = New List(Of NLightFeature)({NLightFeature.ChannelRelayState, NLightFeature.ChannelDimLevel})
                    NLightResourceHelper.UpdateNLightChannelResourceFeatures(Me, features)
                Case NLightChannelType.Occupancy
                    Dim features As List(Of NLightFeature) = New List(Of NLightFeature)({NLightFeature.ChannelOccupied})
                    NLightResourceHelper.UpdateNLightChannelResourceFeatures(Me, features)
                Case NLightChannelType.Photocell
                    Dim features As List(Of NLightFeature) = New List(Of NLightFeature)({NLightFeature.ChannelPhotocellInhibit})
                    NLightResourceHelper.UpdateNLightChannelResourceFeatures(Me, features)
                Case Else
                    NLightResourceHelper.UpdateNLightChannelResourceFeatures(Me, New List(Of NLightFeature))
            End Select
        End Sub

        Public Function GetObject(ByVal name As String) As NLightBacnetObjectResource Implements INLightObjectResourceOwner.GetObject
            ' Returns the first linked object whose ShortObjectName equals name, ignoring case, or
            ' Nothing if none matches.
            Dim relation As ResourceRelationship = GetRelationsAsSource(GetType(NLightBacnetObjectResource)).FirstOrDefault(Function(objectRelation) String.Equals(CType(CType(objectRelation.ToResource, NLightBacnetObjectResource).ShortObjectName.Value, String), name, StringComparison.OrdinalIgnoreCase))
            Return If(relation IsNot Nothing, CType(relation.ToResource, NLightBacnetObjectResource), Nothing)
        End Function

        Public Function GetObjects() As IEnumerable(Of NLightBacnetObjectResource) Implements INLightObjectResourceOwner.GetObjects
            ' The result is lazy, so the relations are read again each time it is enumerated.
            Return GetRelationsAsSource(GetType(NLightBacnetObjectResource)).Select(Function(relation) CType(relation.ToResource, NLightBacnetObjectResource))
        End Function

        Public Overrides Function ConfigureDeviceAsync(ByVal platform As Platform) As ConfigureDeviceTask
            ' >>> nothing to configure for this resource
            Return Nothing
        End Function

        ''' <summary>
        ''' A request for InSync becomes PartiallyInSync if any channel BACnet object is not InSync.
        ''' For example, with two objects of which one is Unconfirmed, the result is
        ''' PartiallyInSync; with no objects it stays InSync.
        ''' </summary>
        Public Sub SetInSyncStatus(ByVal status As NLightConfigurationInSyncStatus)
            If status = NLightConfigurationInSyncStatus.InSync Then
                For Each objectResource As NLightChannelBacnetObjectResource In GetObjects().OfType(Of NLightChannelBacnetObjectResource)()
                    If objectResource.InSyncStatusProperty.Value <> NLightConfigurationInSyncStatus.InSync Then
                        status = NLightConfigurationInSyncStatus.PartiallyInSync
                    End If
                Next
            End If
            InSyncStatusProperty.FastSetValue(status)

            ' Only NotInSync and Unconfirmed are pushed down to the channel objects; InSync and
            ' PartiallyInSync leave the objects as they are.
            If status = NLightConfigurationInSyncStatus.NotInSync OrElse status = NLightConfigurationInSyncStatus.Unconfirmed Then
                For Each objectResource In GetObjects().OfType(Of NLightChannelBacnetObjectResource)()
                    objectResource.SetInSyncStatus(status)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Offers every NLightChannelType member with its description, using the numeric value as a
        ''' Double.
        ''' </summary>
        Private Function OnGetChannelTypes() As List(Of PropertyEnumMember)
            Dim enumMembers As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)()
            For Each val As NLightChannelType In [Enum].GetValues(GetType(NLightChannelType))
                enumMembers.Add(New PropertyEnumMember(CType(val, Double), EnumTools.GetEnumMemberDescription(GetType(NLightChannelType), val)))
            Next
            Return enumMembers
        End Function

        ''' <summary>
        ''' Offers every gateway type except Local, although the range logic still handles Local
        ''' when it is the value.
        ''' </summary>
        Private Function OnGetGatewayTypes() As List(Of PropertyEnumMember)
            Dim enumMembers As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)()
            For Each val As NLightChannelGatewayType In [Enum].GetValues(GetType(NLightChannelGatewayType))
                If val <> NLightChannelGatewayType.Local Then
                    enumMembers.Add(New PropertyEnumMember(CType(val, Double), EnumTools.GetEnumMemberDescription(GetType(NLightChannelGatewayType), val)))
                End If
            Next
            Return enumMembers
        End Function

        ''' <summary>
        ''' Accepts zero to eight hex digits, so an empty string matches too.
        ''' </summary>
        Private Function IsHexadecimal(ByVal value As String) As Boolean
            Return Regex.IsMatch(value, "^[A-Fa-f0-9]{0,8}$")
        End Function

#End Region

#Region "Unique Id"

        ''' <summary>
        ''' Rejects non-hex input with an ArgumentException; valid input is returned unchanged.
        ''' </summary>
        Protected Function OnValidateGatewayId(ByVal prop As ObjectProperty, ByVal value As String) As Object
            If Not IsHexadecimal(value) Then
                Throw New ArgumentException("Invalid gateway ID!")
            End If

            Return value
        End Function

        Private Function OnGetUniqueId() As String
            Return GetUniqueId(True)
        End Function

        ''' <summary>
        ''' A Local identifier uses type, gateway type, gateway ID, zone and channel number and
        ''' honours useWildcard. A Global identifier uses only type and channel number. Any other
        ''' mode gives an empty string. The UniqueId property always passes True.
        ''' </summary>
        Public Function GetUniqueId(useWildcard As Boolean) As String
            Select Case ChannelMode.Value
                Case NLightChannelMode.Local
                    Return NLightChannelIdentifierHelper.FormatLocalIdentifier(ChannelType.Value, GatewayType.Value, GatewayId.Value, ZoneId.Value, ChannelNumber.Value, useWildcard)
                Case NLightChannelMode.Global
                    Return NLightChannelIdentifierHelper.FormatGlobalIdentifier(ChannelType.Value, CInt(ChannelNumber.Value))
                Case Else
                    Return String.Empty
            End Select
        End Function

#End Region

        ''' <summary>
        ''' Runs the base checks first. A duplicate channel then fails validation with Error
        ''' severity.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(ByVal platform As Platform)
            MyBase.ValidateConfiguration(platform)
            If IsChannelAlreadyInUse() Then
                Throw New InvalidConfigurationException("More than one nLight channel are configured identically.", Nothing, ErrorSeverity.[Error])
            End If
        End Sub

        ''' <summary>
        ''' Local channels are compared by UniqueId; Global channels by type and label, so their
        ''' channel number plays no part.
        ''' </summary>
        Public Function IsChannelAlreadyInUse() As Boolean
            If ChannelMode.Value = NLightChannelMode.Local Then
                Return IsLocalChannelAlreadyInUse(UniqueId.Value)
            End If

            Return IsGlobalChannelAlreadyInUse(ChannelType.Value, Label.Value)
        End Function

        Public Function IsLocalChannelAlreadyInUse(ByVal uniqueId As String) As Boolean
            ' Ignores this instance by reference and compares only with other Local channels,
            ' ignoring case.
            Return Me.ResourceManager.GetResources(Of NLightChannelResource)(True).FirstOrDefault(Function(res) Not Object.ReferenceEquals(res, Me) AndAlso res.ChannelMode.Value = NLightChannelMode.Local AndAlso String.Equals(res.UniqueId.Value, uniqueId, StringComparison.OrdinalIgnoreCase)) IsNot Nothing
        End Function

        Public Function IsGlobalChannelAlreadyInUse(ByVal channelType As NLightChannelType, ByVal label As String) As Boolean
            ' A match needs Global mode, the same channel type and a label equal apart from case.
            Return Me.ResourceManager.GetResources(Of NLightChannelResource)(True).FirstOrDefault(Function(res) Not Object.ReferenceEquals(res, Me) AndAlso res.ChannelMode.Value = NLightChannelMode.Global AndAlso res.ChannelType.Value = channelType AndAlso String.Equals(res.Label.Value, label, StringComparison.OrdinalIgnoreCase)) IsNot Nothing
        End Function

#Region "IObjectValidator Interface"

        ''' <summary>
        ''' A property with no Operational attribute, or with Operational True, is validated by the
        ''' base class. One marked non-operational, such as GatewayId outside a Local
        ''' SpecificBridge, is skipped.
        ''' </summary>
        Public Overrides Sub ValidateProperty(ByVal prop As ObjectProperty)
            Dim op As OperationalAttribute = prop.GetAttribute(Of OperationalAttribute)()
            If op Is Nothing OrElse op.Operational Then
                MyBase.ValidateProperty(prop)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Setting the flag before the base read keeps values loaded by the reader from firing
        ''' handlers or changing the sync status.
        ''' </summary>
        Protected Overrides Sub NotifyBeginRead(ByVal reader As ObjectReader)
            m_ManualChange = True
            MyBase.NotifyBeginRead(reader)
        End Sub

        ''' <summary>
        ''' Finally clears the flag even if the base read or UpdateResourceDrivenUsers throws, so
        ''' later edits are handled again.
        ''' </summary>
        Protected Overrides Sub NotifyEndRead(ByVal reader As ObjectReader)
            Try
                MyBase.NotifyEndRead(reader)
                UpdateResourceDrivenUsers()
            Finally
                m_ManualChange = False
            End Try
        End Sub

    End Class
End Namespace
