' Models an nLight profile as a configuration resource whose edits to ObjectName, Mode and
' ProfileName are routed by OnResourcePropertyChanged to dedicated handlers. The m_ManualChange
' flag mutes that routing while a handler writes properties itself and between NotifyBeginRead and
' NotifyEndRead. Mode decides whether ProfileName and UniqueIdentifier carry a read-only
' attribute, stripped in BeginUpdate and reassigned from Mode in EndUpdate and after
' deserialization. Linked BACnet objects are reached through source relations, get their indices
' re-derived when the profile's index changes, and exchange sync status with the profile.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Collections

Namespace Model.Configuration.IP.NLight

    <Serializable()>
    <Description("nLight Profile")>
    <ResourceConfigurationInfo("NLightProfile")>
    <DefaultResourceModeAttribute(CType(117, ResourceMode))>
    <ResourceBlockInfo(GetType(NLightProfile))>
    <ObjectXmlReaderAttribute(GetType(NLightProfileResourceXmlReader))>
    Public Class NLightProfileResource
        Inherits IPResource
        Implements INLightResource, INLightObjectResourceOwner

        ''' <summary>
        ''' Set while a handler runs and during an object read, making ShouldHandleChange return
        ''' False so writes like ObjectName.Value = ProfileName.Value don't re-enter the handlers;
        ''' NonSerialized, so a restored instance starts False.
        ''' </summary>
        <NonSerialized>
        Private m_ManualChange As Boolean

        ''' <summary>
        ''' Registered by InitializeProperties just ahead of ObjectDescription; an empty value is
        ''' replaced by the generated name.
        ''' </summary>
        <Category("General")>
        <DisplayName("Object name")>
        <SerializableProperty(False)>
        Public ReadOnly Property ObjectName As ReflectionMemberProperty(Of String)
            Get
                Return Properties.Item("ObjectName")
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to hide the inherited description from the property grid via
        ''' Browsable(False).
        ''' </summary>
        <Browsable(False)>
        Public Overrides ReadOnly Property ObjectDescription As ReflectionMemberProperty(Of String)
            Get
                Return MyBase.ObjectDescription
            End Get
        End Property

        ''' <summary>
        ''' Auto makes ProfileName and UniqueIdentifier read-only; in Manual, a profile-name edit
        ''' clears UniqueIdentifier and marks the profile Unconfirmed.
        ''' </summary>
        <Category("Configuration")>
        <DefaultValue(0)>
        Public ReadOnly Property ModeProperty As GenericProperty(Of NLightResourceConfigurationMode) Implements INLightResource.ModeProperty
            Get
                Return Properties.Item("Mode")
            End Get
        End Property

        ''' <summary>
        ''' Written in this class only through SetInSyncStatus, which may downgrade InSync and
        ''' pushes NotInSync or Unconfirmed down to profile objects.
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

        ''' <summary>
        ''' Source of the generated name and of ObjectName while ObjectName still tracks it;
        ''' ValidateConfiguration rejects a value shared with another profile, ignoring case.
        ''' </summary>
        <DisplayName("Profile name")>
        <Category("Selection")>
        <[Shared].Properties.XmlElementName("Label")>
        <Reportable(True)>
        Public ReadOnly Property ProfileName As GenericProperty(Of String)
            Get
                Return Properties.Item("ProfileName")
            End Get
        End Property

        <Category("nLight Properties")>
        <DisplayName("Gateway")>
        <Operational(False)>
        <[Shared].Properties.XmlElementName("Model")>
        Public ReadOnly Property GatewayIdentifier As GenericProperty(Of String)
            Get
                Return Properties.Item("GatewayIdentifier")
            End Get
        End Property

        <Category("nLight Properties")>
        <DisplayName("Unique identifier")>
        <ReadOnlyProperty(True)>
        <SerializableProperty(False)>
        <Operational(False)>
        <[Shared].Properties.XmlElementName("HexID")>
        Public ReadOnly Property UniqueIdentifier As GenericProperty(Of String)
            Get
                Return Properties.Item("UniqueIdentifier")
            End Get
        End Property

        ''' <summary>
        ''' Profile number is one-based: Index 0 gives "NP1", Index 4 gives "NP5".
        ''' </summary>
        Public Overrides ReadOnly Property SummarizedObjectIdentification As String
            Get
                Return "NP" & CStr(Index + 1)
            End Get
        End Property

        Public Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Change handling is skipped while deserializing, so once the restored Mode is available
        ''' the read-only attributes are assigned here.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)
            RefreshAttributes(AttributeAction.Assign)
        End Sub

        ''' <summary>
        ''' Strips the read-only attributes for the span of the update; ShouldHandleAttributes
        ''' declines while InUpdate, so EndUpdate reassigns them from the final Mode.
        ''' </summary>
        Public Overrides Sub BeginUpdate()
            MyBase.BeginUpdate()
            RefreshAttributes(AttributeAction.Reset)
        End Sub

        Public Overrides Sub EndUpdate()
            MyBase.EndUpdate()
            RefreshAttributes(AttributeAction.Assign)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' ObjectDescription must already be registered by the base call above, since
            ' ObjectName is inserted at its position and so precedes it.
            Properties.Insert(Properties.IndexOf(ObjectDescription), New ReflectionMemberProperty(Of String)(Me, "ObjectName", "Name"))
            Properties.Add(New GenericProperty(Of NLightResourceConfigurationMode)(Me, "Mode"))
            Properties.Add(New GenericProperty(Of NLightConfigurationInSyncStatus)(Me, "InSyncStatus"))
            Properties.Add(New GenericProperty(Of String)(Me, "GatewayIdentifier"))
            Properties.Add(New GenericProperty(Of String)(Me, "ProfileName"))
            Properties.Add(New GenericProperty(Of String)(Me, "UniqueIdentifier"))

            ' Reset value is empty; an empty ObjectName reaching OnObjectNameChanged is replaced
            ' by the generated name.
            ObjectName.PropertyResetValue = String.Empty
            Save()
        End Sub

        ''' <summary>
        ''' Nothing is handled while m_ManualChange is set, when the root event carries no actual
        ''' value change, or during deserialization.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If m_ManualChange Then
                Return False
            End If

            If Not e.RootEvent.ValueChanged Then
                Return False
            End If

            If (InDeserializationProcess) Then
                Return False
            End If

            Return True
        End Function

        Protected Function ShouldHandleAttributes() As Boolean

            If InDeserializationProcess Then
                Return False
            End If

            If InUpdate Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Handlers are picked by reference identity of the changed property; the flag mutes their
        ''' own writes, Finally clears it even if one throws, and the base is notified either way.
        ''' </summary>
        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            If ShouldHandleChange(e) Then
                m_ManualChange = True

                Try
                    Select Case True
                        Case e.RootEvent.Property Is ObjectName
                            OnObjectNameChanged(e)

                        Case e.RootEvent.Property Is ModeProperty
                            OnModeChanged(e)

                        Case e.RootEvent.Property Is ProfileName
                            OnProfileNameChanged(e)

                    End Select
                Finally
                    m_ManualChange = False
                End Try
            End If
            MyBase.OnResourcePropertyChanged(e)
        End Sub

        ''' <summary>
        ''' A null or empty name falls back to the profile name, or to the default display name when
        ''' that is empty too.
        ''' </summary>
        Private Sub OnObjectNameChanged(e As ResourcePropertyChangedEventArgs)
            If String.IsNullOrEmpty(e.RootEvent.NewValue) Then
                Name = GetGeneratedResourceName()
            End If
        End Sub

        Private Sub OnModeChanged(e As ResourcePropertyChangedEventArgs)
            If ShouldHandleAttributes() Then
                RefreshProfileNameReadOnlyAttribute(AttributeAction.Assign)
                RefreshUniqueIdentifierReadOnlyAttribute(AttributeAction.Assign)
            End If
        End Sub

        ''' <summary>
        ''' Example: ObjectName "Lobby", old profile name "Lobby", new "Atrium" makes ObjectName
        ''' "Atrium"; had ObjectName been "Custom", it stays. Clearing ProfileName refills it with
        ''' the default display name, since GetGeneratedResourceName then finds it empty.
        ''' </summary>
        Private Sub OnProfileNameChanged(e As ResourcePropertyChangedEventArgs)
            If String.IsNullOrEmpty(e.RootEvent.NewValue) Then
                ProfileName.Value = GetGeneratedResourceName()
            End If

            If String.Equals(ObjectName.Value, GetDefaultNameToDisplay) OrElse Object.Equals(ObjectName.Value, e.RootEvent.OldValue) Then
                ObjectName.Value = ProfileName.Value
            End If

            ' An edited profile name invalidates the stored identifier, and Unconfirmed is also
            ' pushed to each linked profile object.
            If ModeProperty.Value = NLightResourceConfigurationMode.Manual Then
                UniqueIdentifier.FastSetValue(String.Empty)
                SetInSyncStatus(NLightConfigurationInSyncStatus.Unconfirmed)
            End If
        End Sub

        Private Sub RefreshAttributes(action As AttributeAction)
            RefreshProfileNameAttributes(action)
            RefreshUniqueIdentifierAttributes(action)
        End Sub

        Private Sub RefreshProfileNameAttributes(action As AttributeAction)
            RefreshProfileNameReadOnlyAttribute(action)
        End Sub

        Private Sub RefreshUniqueIdentifierAttributes(action As AttributeAction)
            RefreshUniqueIdentifierReadOnlyAttribute(action)
        End Sub

        ''' <summary>
        ''' Reset removes the attribute; Assign adds one whose flag is True only when Mode is Auto.
        ''' </summary>
        Private Sub RefreshProfileNameReadOnlyAttribute(action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    ProfileName.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Case AttributeAction.Assign
                    ProfileName.AddAttribute(New ReadOnlyPropertyAttribute(ModeProperty.Value = NLightResourceConfigurationMode.Auto))
            End Select
        End Sub

        Private Sub RefreshUniqueIdentifierReadOnlyAttribute(action As AttributeAction)
            Select Case action
                Case AttributeAction.Reset
                    UniqueIdentifier.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                Case AttributeAction.Assign
                    UniqueIdentifier.AddAttribute(New ReadOnlyPropertyAttribute(ModeProperty.Value = NLightResourceConfigurationMode.Auto))
            End Select
        End Sub

        ''' <summary>
        ''' Example: ProfileName "Atrium" returns "Atrium"; Nothing or "" returns
        ''' GetDefaultNameToDisplay().
        ''' </summary>
        Public Function GetGeneratedResourceName() As String
            If Not String.IsNullOrEmpty(ProfileName.Value) Then
                Return ProfileName.Value
            End If

            Return GetDefaultNameToDisplay()
        End Function

        ''' <summary>
        ''' Linear search of source relations to NLightBacnetObjectResource, matching
        ''' ShortObjectName ignoring case; the first match wins, Nothing when none matches.
        ''' </summary>
        Public Function GetObject(name As String) As NLightBacnetObjectResource Implements INLightObjectResourceOwner.GetObject
            Dim foundRelation As ResourceRelationship = GetRelationsAsSource(GetType(NLightBacnetObjectResource)).FirstOrDefault(Function(relation) String.Equals(DirectCast(relation.ToResource, NLightBacnetObjectResource).ShortObjectName.Value, name, StringComparison.OrdinalIgnoreCase))
            If foundRelation IsNot Nothing Then
                Return DirectCast(foundRelation.ToResource, NLightBacnetObjectResource)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Deferred LINQ query: each enumeration re-reads the current relations.
        ''' </summary>
        Public Function GetObjects() As IEnumerable(Of NLightBacnetObjectResource) Implements INLightObjectResourceOwner.GetObjects
            Return GetRelationsAsSource(GetType(NLightBacnetObjectResource)).Select(Function(relation) DirectCast(relation.ToResource, NLightBacnetObjectResource))
        End Function

        Public Overrides Function ConfigureDeviceAsync(platform As Platforms.Platform) As ConfigureDeviceTask
            Return Nothing
        End Function

        ''' <summary>
        ''' Linked objects' indices are derived from this index, so they are recomputed right after
        ''' the base applies the change.
        ''' </summary>
        Protected Overrides Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            MyBase.OnIndexChanged(oldIndex, newIndex)

            UpdateAssociatedObjectsResourceIndex()
            UpdateResourceDrivenUsers()
        End Sub

        Private Sub UpdateAssociatedObjectsResourceIndex()
            For Each objectResource In GetObjects()
                UpdateObjectsResourceIndex(objectResource)
            Next
        End Sub

        ''' <summary>
        ''' Pole number is passed only for objects implementing INLightPoleFeatureResource, Nothing
        ''' otherwise.
        ''' </summary>
        Private Sub UpdateObjectsResourceIndex(objectResource As NLightBacnetObjectResource)
            Dim poleNumber As Integer? = Nothing
            If TypeOf objectResource Is INLightPoleFeatureResource Then
                poleNumber = CType(objectResource, INLightPoleFeatureResource).PoleNumberProperty.Value
            End If

            ' ComposeObjectIdentifier takes the one-based profile number (Index 2 passes 3);
            ' subtracting 1 from its result gives a zero-based index, and the object is moved only
            ' when its index differs.
            Dim objectIndex = NLightObjectIdentifierHelper.ComposeObjectIdentifier(Me.Index + 1, objectResource.Feature, poleNumber) - 1
            If DirectCast(objectResource, ResourceUsageInfo).Index <> objectIndex Then
                DirectCast(objectResource, ResourceUsageInfo).ResourceManager.ChangeResourceIndex(DirectCast(objectResource, ResourceUsageInfo), objectIndex)
            End If
        End Sub

        ''' <summary>
        ''' Example: asked for InSync while one linked device object is NotInSync, the profile
        ''' stores PartiallyInSync. NotInSync and Unconfirmed are then copied to each linked profile
        ''' object; InSync and PartiallyInSync stay on the profile.
        ''' </summary>
        Public Sub SetInSyncStatus(status As NLightConfigurationInSyncStatus)
            If status = NLightConfigurationInSyncStatus.InSync Then
                For Each deviceResource In GetObjects().OfType(Of NLightDeviceBacnetObjectResource)()
                    If deviceResource.InSyncStatusProperty.Value <> NLightConfigurationInSyncStatus.InSync Then
                        status = NLightConfigurationInSyncStatus.PartiallyInSync
                    End If
                Next
            End If
            InSyncStatusProperty.FastSetValue(status)
            If status = NLightConfigurationInSyncStatus.NotInSync OrElse status = NLightConfigurationInSyncStatus.Unconfirmed Then
                For Each profileResource In GetObjects().OfType(Of NLightProfileBacnetObjectResource)()
                    profileResource.SetInSyncStatus(status)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Base validation runs first; a profile name shared with another profile then raises
        ''' InvalidConfigurationException.
        ''' </summary>
        Public Overrides Sub ValidateConfiguration(platform As Platforms.Platform)
            MyBase.ValidateConfiguration(platform)

            If IsIdentifierAlreadyUsed() Then
                Throw New InvalidConfigurationException("More than one nLight profile share the same profile name.", Nothing, CType(0, Compilation.ErrorSeverity))
            End If
        End Sub

        Public Function IsIdentifierAlreadyUsed() As Boolean
            Return IsIdentifierAlreadyUsed(ProfileName.Value)
        End Function

        ''' <summary>
        ''' Compares against every other profile the manager returns, skipping empty names and
        ''' ignoring case, so "Lobby" against "LOBBY" counts; a null or empty argument never
        ''' matches.
        ''' </summary>
        Public Function IsIdentifierAlreadyUsed(profileName As String) As Boolean
            Dim resources = ResourceManager.GetResources(Of NLightProfileResource)(True)
            For Each resource In resources
                If resource IsNot Me AndAlso Not String.IsNullOrEmpty(resource.ProfileName.Value) AndAlso String.Equals(resource.ProfileName.Value, profileName, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Muting starts before the base read, so values assigned by the reader don't trigger the
        ''' change handlers.
        ''' </summary>
        Protected Overrides Sub NotifyBeginRead(reader As ObjectReader)
            m_ManualChange = True
            MyBase.NotifyBeginRead(reader)
        End Sub

        Protected Overrides Sub NotifyEndRead(reader As ObjectReader)
            ' Finally clears the flag even if the base read or UpdateResourceDrivenUsers throws;
            ' otherwise later edits would stay ignored.
            Try
                MyBase.NotifyEndRead(reader)

                UpdateResourceDrivenUsers()
            Finally
                m_ManualChange = False
            End Try
        End Sub

        ''' <summary>
        ''' Reset strips the read-only attributes; Assign rebuilds them from the current Mode.
        ''' </summary>
        Private Enum AttributeAction As Integer
            Reset = 0
            Assign = 1
        End Enum

    End Class
End Namespace
