' Models one nLight device in the project configuration. Its properties are registered once in
' InitializeProperties and fetched by name from the Properties collection. Its BACnet point
' objects are reached through relations where the device is the source. Object indexes derive from
' the device index through NLightObjectIdentifierHelper, adding one to go to identifiers and
' subtracting one to come back. OnIndexChanged and the helper's AddObjectResource both rely on
' that same formula. The sync status combines the device's own state with that of its device
' objects. Reads are bracketed by NotifyBeginRead and NotifyEndRead, which toggle m_ManualChange
' and refresh resource-driven users afterwards.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Xml

Namespace Model.Configuration.IP.NLight

    ''' <summary>
    ''' One nLight device. It owns its BACnet point objects through relations where it is the
    ''' source; each object's index is composed from this device's index and follows it.
    ''' </summary>
    <Serializable()>
    <Description("nLight Device")>
    <ResourceConfigurationInfo("NLightDevice")>
    <DefaultResourceMode(ResourceMode.MultipleIndexesAndResources Or ResourceMode.InactiveAllowed)>
    <ResourceBlockInfo(GetType(NLightDevice))>
    <ObjectXmlReaderAttribute(GetType(NLightDeviceResourceXmlReader))>
    Public Class NLightDeviceResource
        Inherits IPResource
        Implements INLightResource, INLightObjectResourceOwner

        ''' <summary>
        ''' Set while the resource is being read, so relations added by the read leave the status alone.
        ''' </summary>
        <NonSerialized>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Backed by a ReflectionMemberProperty over this resource's Name member (see
        ''' InitializeProperties), so it reflects the resource name rather than holding a value of
        ''' its own.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False)>
        Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                ' Each getter looks up the key given when the property was registered in
                ' InitializeProperties; a renamed key there makes the lookup fail.
                Return Properties.Item("ObjectName")
            End Get
        End Property

        <Category("Configuration")>
        <DefaultValue(0)>
        Public ReadOnly Property ModeProperty As GenericProperty(Of NLightResourceConfigurationMode) Implements INLightResource.ModeProperty
            Get
                ' The key is "Mode", not the property's own name.
                Return Properties.Item("Mode")
            End Get
        End Property

        ''' <summary>
        ''' Written by SetInSyncStatus, which can lower a requested InSync to PartiallyInSync.
        ''' </summary>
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
                Return Properties.Item("InSyncStatus")
            End Get
        End Property

        <Category("nLight Properties")>
        <DisplayName("Model")>
        <Reportable(True)>
        <[Shared].Properties.XmlElementName("Model")>
        Public ReadOnly Property Model As GenericProperty(Of String)
            Get
                Return Properties.Item("Model")
            End Get
        End Property

        <Category("nLight Properties")>
        <DisplayName("Label")>
        <Reportable(True)>
        <[Shared].Properties.XmlElementName("Label")>
        Public ReadOnly Property Label As GenericProperty(Of String)
            Get
                Return Properties.Item("Label")
            End Get
        End Property

        ''' <summary>
        ''' Imports and IsIdentifierAlreadyUsed compare this value without regard to case.
        ''' </summary>
        <Category("nLight Properties")>
        <DisplayName("Unique identifier")>
        <ReadOnlyProperty(True)>
        <Operational(False)>
        <[Shared].Properties.XmlElementName("HexID")>
        Public ReadOnly Property UniqueIdentifier As GenericProperty(Of String)
            Get
                Return Properties.Item("UniqueIdentifier")
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' ObjectName is inserted just ahead of ObjectDescription so it is ordered before it;
            ' the rest are appended at the end.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Properties.Add(New GenericProperty(Of NLightResourceConfigurationMode)(Me, "Mode"))
            Properties.Add(New GenericProperty(Of NLightConfigurationInSyncStatus)(Me, "InSyncStatus"))
            Properties.Add(New GenericProperty(Of String)(Me, "Model"))
            Properties.Add(New GenericProperty(Of String)(Me, "Label"))
            Properties.Add(New GenericProperty(Of String)(Me, "UniqueIdentifier"))

            ' Resetting ObjectName yields an empty string.
            ObjectName.PropertyResetValue = String.Empty
            Save()
        End Sub

        ''' <summary>Get the generated resource name</summary>
        Public Function GetGeneratedResourceName() As String
            ' A non-empty Label wins: Label "Lobby" gives "Lobby", while a null or empty Label
            ' falls back to GetDefaultNameToDisplay().
            If Not String.IsNullOrEmpty(Label.Value) Then
                Return Label.Value
            End If

            Return GetDefaultNameToDisplay()
        End Function

        ''' <summary>
        ''' Get the resource type given the corresponding nLight bacnet object device resource name
        ''' ("nLight" followed by the name of a device feature, e.g. nLightBatteryStatus).
        ''' </summary>
        Public Function GetNLightBacnetObjectResourceTypeFromDeviceResourceName(deviceResourceName As String) As Type
            ' A name matches only a feature that has a resource type and applies to device BACnet
            ' objects; the first match in enum order is returned, ignoring case.
            For Each feature As NLightFeature In [Enum].GetValues(GetType(NLightFeature))
                Dim resourceType = NLightFeatureHelper.GetFeatureResourceType(feature)
                If resourceType IsNot Nothing AndAlso NLightFeatureHelper.IsFeatureApplicableToResource(feature, GetType(NLightDeviceBacnetObjectResource)) _
                   AndAlso String.Equals(deviceResourceName, "nLight" & feature.ToString(), StringComparison.OrdinalIgnoreCase) Then
                    Return resourceType
                End If
            Next

            ' An unknown name raises InvalidConfigurationException rather than returning Nothing.
            Throw New InvalidConfigurationException($"Unknown nLight device resource type of '{deviceResourceName}'")
        End Function

        ''' <summary>
        ''' Index is zero-based and identifiers one-based, so one is added to both sides. Example:
        ''' device Index 4 means device number 5, and an object index qualifies only if its
        ''' identifier decomposes to device number 5.
        ''' </summary>
        Public Function CanBeAssociatedToObjectResourceIndex(objectIndex As Integer) As Boolean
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

        Public Function GetObject(name As String) As NLightBacnetObjectResource Implements INLightObjectResourceOwner.GetObject
            ' Short names are compared ignoring case, and the first match is returned. When no
            ' object has that name, the result is Nothing.
            Dim foundRelation As ResourceRelationship = GetRelationsAsSource(GetType(NLightBacnetObjectResource)).FirstOrDefault(Function(relation) String.Equals(DirectCast(relation.ToResource, NLightBacnetObjectResource).ShortObjectName.Value, name, StringComparison.OrdinalIgnoreCase))
            If foundRelation IsNot Nothing Then
                Return DirectCast(foundRelation.ToResource, NLightBacnetObjectResource)
            End If

            Return Nothing
        End Function

        Public Function GetObjects() As IEnumerable(Of NLightBacnetObjectResource) Implements INLightObjectResourceOwner.GetObjects
            ' The result is lazy; callers that change relations while iterating take a ToList
            ' snapshot first, as OnIndexChanged does.
            Return GetRelationsAsSource(GetType(NLightBacnetObjectResource)).Select(Function(relation) DirectCast(relation.ToResource, NLightBacnetObjectResource))
        End Function

        Public Overrides Function ConfigureDeviceAsync(platform As Platforms.Platform) As ConfigureDeviceTask
            ' No configure task is produced for an nLight device.
            Return Nothing
        End Function

        ''' <summary>
        ''' Object indexes are composed from the device index, so they must follow it.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)

            ' A snapshot is taken so the index changes made inside the loop do not run against a
            ' live enumeration of the relations.
            For Each objectResource In GetObjects().ToList()
                Dim poleNumber As Integer? = Nothing
                If TypeOf objectResource Is INLightPoleFeatureResource Then
                    ' Only pole features pass a pole number into the identifier; other features
                    ' pass Nothing.
                    poleNumber = CType(objectResource, INLightPoleFeatureResource).PoleNumberProperty.Value
                End If
                ' Example: the device moves to Index 7, so device number 8 is composed with the
                ' object's feature and pole. Subtracting one gives the object's zero-based index,
                ' and only objects whose index differs are moved.
                Dim objectIndex = NLightObjectIdentifierHelper.ComposeObjectIdentifier(Me.Index + 1, objectResource.Feature, poleNumber) - 1
                If objectResource.Index <> objectIndex Then
                    objectResource.ResourceManager.ChangeResourceIndex(objectResource, objectIndex)
                End If
            Next
            ' Runs once after all objects are re-indexed, the same refresh NotifyEndRead performs.
            UpdateResourceDrivenUsers()
        End Sub

        ''' <summary>
        ''' InSync is lowered to PartiallyInSync if any device object is not InSync. Only NotInSync
        ''' and Unconfirmed are pushed down to the device objects.
        ''' </summary>
        Public Sub SetInSyncStatus(status As NLightConfigurationInSyncStatus)
            ' Only device-level BACnet objects count toward the status; other object kinds are
            ' ignored.
            Dim objects = GetObjects().OfType(Of NLightDeviceBacnetObjectResource)().ToList()
            ' Example: InSync is requested while one device object is NotInSync, so the device
            ' stores PartiallyInSync.
            If status = NLightConfigurationInSyncStatus.InSync Then
                For Each objectResource In objects
                    If objectResource.InSyncStatusProperty.Value <> NLightConfigurationInSyncStatus.InSync Then
                        status = NLightConfigurationInSyncStatus.PartiallyInSync
                    End If
                Next
            End If
            InSyncStatusProperty.FastSetValue(status)
            ' InSync and PartiallyInSync are not pushed down, so the objects keep their own
            ' statuses in those cases.
            If status = NLightConfigurationInSyncStatus.NotInSync OrElse status = NLightConfigurationInSyncStatus.Unconfirmed Then
                For Each objectResource In objects
                    objectResource.SetInSyncStatus(status)
                Next
            End If
        End Sub

        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            ' A duplicate is only reported when this device's identifier is shared; see the
            ' overload below for what is ignored.
            If IsIdentifierAlreadyUsed() Then
                Throw New InvalidConfigurationException("More than one nLight device share the same unique identifier.", Nothing, CType(0, Compilation.ErrorSeverity))
            End If
        End Sub

        ''' <summary>
        ''' Checks this device's current UniqueIdentifier.
        ''' </summary>
        Public Function IsIdentifierAlreadyUsed() As Boolean
            Return IsIdentifierAlreadyUsed(UniqueIdentifier.Value)
        End Function

        ''' <summary>
        ''' Compares case-insensitively and ignores this device and devices with no identifier.
        ''' </summary>
        Public Function IsIdentifierAlreadyUsed(identifier As String) As Boolean
            For Each resource In ResourceManager.GetResources(Of NLightDeviceResource)(True)
                ' A null or empty identifier never matches, because devices with empty identifiers
                ' are skipped, so the result is False.
                If resource IsNot Me AndAlso Not String.IsNullOrEmpty(resource.UniqueIdentifier.Value) AndAlso String.Equals(resource.UniqueIdentifier.Value, identifier, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Protected Overrides Sub NotifyBeginRead(reader As ObjectReader)
            ' The flag is set before the base call so it is in effect for the whole base read.
            m_ManualChange = True
            MyBase.NotifyBeginRead(reader)
        End Sub

        Protected Overrides Sub NotifyEndRead(reader As ObjectReader)
            Try
                MyBase.NotifyEndRead(reader)

                ' Users are refreshed only after the base has finished applying the read values.
                UpdateResourceDrivenUsers()
            Finally
                ' Finally clears the flag even if the base end-read or the refresh throws;
                ' otherwise later changes would still be treated as part of a read.
                m_ManualChange = False
            End Try
        End Sub

    End Class
End Namespace
