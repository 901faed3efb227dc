' Models one numbered resource that a ResourceManager holds and that a collection of users (often
' Blocks) share, and keeps the resource's name, description, active state and output port format
' in step with those users. Setters push values out to the users, and each non-temporary user's
' PropertyChanged and PortFormatChanged events feed changes back, with m_ModifyingValue stopping
' format pushes from echoing back. Ownership relations are stored by the ResourceManager and
' queried through it; Active cascades along them. Custom serialization writes name, description
' and format, and parks sub-resource entries until SetupDeserializedSubResourceRelations turns
' them into relations once a manager is attached.
#Region " Imports "

Imports System.Reflection
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.LediInfo
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Shapes.Blocks.Custom
Imports Braretix.Shared
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools
Imports System.CodeDom
Imports System.Text.RegularExpressions
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.EventsData
Imports Braretix.Gpl.Model.Shapes.Links.Connections
Imports Braretix.Gpl.Model.Shapes.Links
Imports Braretix.Gpl.Model.Configuration.ResourceRelationshipType
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Properties.Interfaces


#End Region

Namespace Configuration
    ''' <summary>
    ''' Both INotifyPropertyChanged contracts are implemented, and OnPropertyChanged raises both
    ''' events with the same arguments, so listeners of either kind see the same notifications.
    ''' </summary>
    <Serializable()> _
    Public Class ResourceUsageInfo
        Inherits SerializableObject
        Implements INotifyPropertyChanged
        Implements System.ComponentModel.INotifyPropertyChanged
        Implements IResourceUser
        Implements ISummarizedObjectIdentification
        Implements IQueryableTarget
        Implements IQueryManagerProvider
        Implements IBindingRestorationHelperProvider
        Implements IReferenceable

#Region " Variable declarations "

        ''' <summary>
        ''' Marked NonSerialized, yet SetObjectData fills it from the TYPE entry; GetObjectData here
        ''' never writes that entry back.
        ''' </summary>
        <NonSerialized()> Private m_LegacyType As ResourceType = ResourceType.NotDefined

        ''' <summary>
        ''' Zero-based; every displayed number is Index + 1, so index 0 shows as 1.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("IDX")> Private m_Index As Integer

        ''' <summary>
        ''' WithEvents so the Handles clauses on OnResourceUsersInserted and OnResourceUsersRemoved
        ''' bind to it; both constructors create it because it is not serialized.
        ''' </summary>
        <NonSerialized()> WithEvents m_ResourceUsers As ResourceUserCollection
        <Braretix.Shared.Serialization.XmlElementName("TAG")> Private m_Tag As String

        ''' <summary>
        ''' An empty value means "no custom name": the Name getter then falls back to
        ''' GetDefaultNameToDisplay, and GetObjectData stores NAME only when this is non-empty.
        ''' </summary>
        <NonSerialized()> Private m_Name As String
        <NonSerialized()> Private m_Description As String
        ''' <summary>
        ''' Changed only through SetResourceManager; not serialized, so a loaded resource has no
        ''' manager, project or platform until one is assigned.
        ''' </summary>
        <NonSerialized()> Private m_ResourceManager As ResourceManager

        <Braretix.Shared.Serialization.XmlElementName("AC")> Private m_Active As Boolean

        ''' <summary>
        ''' Written as FORMAT only while the resource has no users; otherwise it follows the primary
        ''' output port of the Block users.
        ''' </summary>
        <NonSerialized()> Private m_ResourceFormat As PortFormat
        ''' <summary>
        ''' True while this object is itself writing formats to user ports, so
        ''' OnResourceUserPortFormatChanged ignores the PortFormatChanged events those writes raise.
        ''' </summary>
        <NonSerialized()> Private m_ModifyingValue As Boolean = False

        ''' <summary>
        ''' Holds the raw "type:index" strings read from SR0..SRn during load;
        ''' SetupDeserializedSubResourceRelations turns them into SingleOwnership relations and then
        ''' clears the list.
        ''' </summary>
        <NonSerialized()> Private m_TemporarySubResourceParameters As List(Of String) = New List(Of String)


        ' Non-serializable
        <NonSerialized> Private m_IsNew As Boolean
        ''' <summary>
        ''' A fresh object per instance, created in both constructors.
        ''' </summary>
        <NonSerialized> Private m_SyncRoot As Object
        ''' <summary>
        ''' A single flag, not a counter: BeginUpdate/EndUpdate pairs do not nest.
        ''' </summary>
        <NonSerialized()> Private m_InUpdate As Boolean
        ''' <summary>
        ''' While set, OnPropertyChanged, BeginUpdate and EndUpdate skip raising events; skipped
        ''' events are not queued or replayed on resume.
        ''' </summary>
        <NonSerialized()> Private m_EventsSuspended As Boolean
        ''' <summary>
        ''' Set on the first SetupResource call; no code in this class clears it, so
        ''' InternalSetupResource runs at most once through SetupResource.
        ''' </summary>
        <NonSerialized()> Private m_Initialized As Boolean

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gives the default display name (type display name plus 1-based index), not a custom
        ''' Name, so the number stays tied to Index.
        ''' </summary>
        Private ReadOnly Property IReferenceable_Number As String Implements IReferenceable.Number
            Get
                Return GetDefaultNameToDisplay()
            End Get
        End Property

        Private ReadOnly Property IReferenceable_Name As String Implements IReferenceable.Name
            Get
                Return Name
            End Get
        End Property

        Private ReadOnly Property IReferenceable_Description As String Implements IReferenceable.Description
            Get
                Return Description
            End Get
        End Property

        Public ReadOnly Property LegacyType As ResourceType
            Get
                Return m_LegacyType
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                Return m_Index
            End Get
        End Property

        Public ReadOnly Property ResourceUsers() As ResourceUserCollection
            Get
                Return m_ResourceUsers
            End Get
        End Property

        Public Property Tag() As String
            Get
                Return m_Tag
            End Get
            Set(ByVal value As String)
                ' The shared String.Equals treats Nothing and an empty string as different, so
                ' switching between them still raises a change; args are built before the
                ' assignment to capture the old value.
                If Not String.Equals(m_Tag, value) Then
                    Dim args As New PropertyChangedEventArgs(Me, NameOf(Tag), m_Tag, value)

                    m_Tag = value
                    OnPropertyChanged(args)
                End If
            End Set
        End Property

        ''' <summary>
        ''' False here; derived resource types override it.
        ''' </summary>
        Friend Overridable ReadOnly Property CanBeSerialized As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Project() As Project
            Get
                ' Nothing whenever the resource is not attached to a manager.
                Return If(m_ResourceManager Is Nothing, Nothing, m_ResourceManager.Project)
            End Get
        End Property

        Public ReadOnly Property ResourceManager() As ResourceManager
            Get
                Return m_ResourceManager
            End Get
        End Property

        Public ReadOnly Property DevicePlatform() As Braretix.Gpl.Model.Platforms.Platform
            Get
                ' Nothing when there is no manager or the manager has no project; many decisions
                ' below (default naming, reset on last user, setup) are skipped in that case.
                Return If(Me.ResourceManager Is Nothing, Nothing, Me.ResourceManager.Project?.DevicePlatform)
            End Get
        End Property

        Public Overridable Property Active() As Boolean
            Get
                Return m_Active
            End Get
            Set(ByVal value As Boolean)
                Dim args As PropertyChangedEventArgs

                ' The event and manager notification fire only on a real change, but the relation
                ' loop below runs on every assignment.
                If m_Active <> value Then
                    args = New PropertyChangedEventArgs(Me, NameOf(Active), m_Active, value)

                    m_Active = value
                    OnPropertyChanged(args)
                    ' The manager is told after PropertyChanged listeners have run, and only when
                    ' attached.
                    Me.ResourceManager?.NotifyResourceActiveChanged(Me)
                End If

                'Note: The resource configuration info is not compiled to Deploy
                'Therefore Deploy do not know if a resource is active or not
                'So for some modules Deploy needs to know this information
                'The active attribut is used by Deploy to identifie configured LOCATION resources
                For Each r As ResourceRelationship In Me.GetAllRelations
                    ' Ownership cascades. Resources this one owns follow its Active value, as does
                    ' the other side of a mutual ownership where this is the target. The loop runs
                    ' whether or not the value changed, but a resource that already has the value
                    ' is not set again, so the two sides of a mutual ownership do not set each other.
                    If r.FromResource Is Me AndAlso r.IsOwnershipRelation Then
                        If r.ToResource.Active <> value Then r.ToResource.Active = value
                    ElseIf r.ToResource Is Me AndAlso r.Type = MutualOwnership Then
                        If r.FromResource.Active <> value Then r.FromResource.Active = value
                    End If
                Next

            End Set
        End Property

        Public Overridable Property Name() As String Implements IResourceUser.Name
            Get
                ' Example: with no custom name, index 2 and a platform allowing several instances
                ' of display name "X", this returns "X 3".
                If String.IsNullOrEmpty(m_Name) Then
                    Return GetDefaultNameToDisplay()
                End If

                Return m_Name
            End Get
            Set(ByVal value As String)
                ' oldName is the effective name (possibly the default), so assigning the current
                ' default text while m_Name is empty is not a change and leaves m_Name empty;
                ' assigning an empty string stores empty and reports the default name as the new
                ' value.
                Dim args As PropertyChangedEventArgs, oldName As String = Me.Name, newName As String

                If Not String.Equals(oldName, value) Then
                    m_Name = value

                    newName = Me.Name
                    args = New PropertyChangedEventArgs(Me, NameOf(Name), oldName, newName)

                    ' Each user is given the effective name; when a user echoes the rename back
                    ' through OnResourceUserPropertyChanged, the equality check above turns it
                    ' into a no-op, which ends the round trip.
                    For Each resourceUser As ResourceUserInfo In Me.ResourceUsers
                        resourceUser.User.Name = newName
                    Next

                    OnPropertyChanged(args)
                End If
            End Set
        End Property

        Public Property Description() As String Implements IResourceUser.Description
            Get
                Return m_Description
            End Get
            Set(ByVal value As String)
                Dim args As PropertyChangedEventArgs

                ' Unlike Name there is no fallback: the raw value is compared, stored and pushed
                ' to users.
                If Not String.Equals(m_Description, value) Then
                    args = New PropertyChangedEventArgs(Me, NameOf(Description), m_Description, value)
                    m_Description = value

                    For Each resourceUser As ResourceUserInfo In Me.ResourceUsers
                        resourceUser.User.Description = value
                    Next

                    OnPropertyChanged(args)
                End If
            End Set
        End Property

        Public Overridable Property ResourceFormat() As PortFormat
            Get
                Return m_ResourceFormat
            End Get
            Set(ByVal value As PortFormat)
                ' Compared with the PortFormat <> operator, so an equal format causes no push and
                ' no event.
                If m_ResourceFormat <> value Then

                    Dim args = New PropertyChangedEventArgs(Me, NameOf(ResourceFormat), m_ResourceFormat, value)
                    m_ResourceFormat = value

                    ' Only each Block user's primary output port is updated; the guard keeps those
                    ' writes from flowing back through OnResourceUserPortFormatChanged to the
                    ' other users.
                    m_ModifyingValue = True
                    For Each user In Me.ResourceUsers
                        If TypeOf user.User Is Block Then
                            Dim firstPort = DirectCast(user.User, Block).OutputPorts.PrimaryPort
                            If firstPort IsNot Nothing Then firstPort.Format = value
                        End If
                    Next
                    m_ModifyingValue = False

                    OnPropertyChanged(args)
                End If
            End Set
        End Property

        Public ReadOnly Property IsNew() As Boolean
            Get
                Return m_IsNew
            End Get
        End Property

        Public ReadOnly Property SyncRoot As Object
            Get
                Return m_SyncRoot
            End Get
        End Property

        Public ReadOnly Property InUpdate() As Boolean
            Get
                Return m_InUpdate
            End Get
        End Property

        Public ReadOnly Property EventsSuspended As Boolean
            Get
                Return m_EventsSuspended
            End Get
        End Property

        ''' <summary>
        ''' Having a manager is not enough; the resource must also be in the manager's
        ''' UsedResources, which SetResourceManager never adds to.
        ''' </summary>
        Public ReadOnly Property IsInsideProject As Boolean
            Get
                Return Me.ResourceManager IsNot Nothing AndAlso Me.ResourceManager.UsedResources.Contains(Me)
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Built from the default display name, so a custom Name does not change the summary.
        ''' </summary>
        Public Overridable ReadOnly Property SummarizedObjectIdentification As String Implements ISummarizedObjectIdentification.SummarizedObjectIdentification
            Get
                Return GetDefaultNameToDisplay.SummarizeName
            End Get
        End Property

        ''' <summary>
        ''' Nothing when no project is reachable; BuildQuery throws in that case.
        ''' </summary>
        ReadOnly Property QueryManager As QueryManager Implements IQueryManagerProvider.QueryManager
            Get
                If Me.Project IsNot Nothing Then
                    Return Me.Project.QueryManager
                End If

                Return Nothing
            End Get
        End Property

        ReadOnly Property BindingRestorationHelper As IBindingRestorationHelper Implements IBindingRestorationHelperProvider.BindingRestorationHelper
            Get
                If Me.Project Is Nothing Then
                    Return Nothing
                End If

                ' A new helper is built on each read, bound to the current project.
                Return New Bindings.ProjectBindingRestorationHelper(Me.Project)
            End Get
        End Property

        Public ReadOnly Property ResourceRenumberStatus As ResourceRenumberStatus
            Get
                ' Reports Idle when unattached, otherwise the manager's current renumbering
                ' status.
                Return If(Me.ResourceManager Is Nothing, ResourceRenumberStatus.Idle, Me.ResourceManager.RenumberingResources)
            End Get
        End Property

#End Region

#Region " Events "

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Private event that satisfies System.ComponentModel.INotifyPropertyChanged;
        ''' OnPropertyChanged raises it alongside the public PropertyChanged.
        ''' </summary>
        Private Event ComponentModelPropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Public Event BatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
        Public Event BatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Raised last by ChangeIndex, after both the Name and Index PropertyChanged notifications.
        ''' </summary>
        Public Event IndexChanged As IndexChangedEventHandler

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Chains to the main constructor with an empty tag.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            Me.New(index, String.Empty)
        End Sub

        ''' <summary>
        ''' A new resource starts inactive, unattached and with m_IsNew set; m_IsNew stays set until
        ''' GetObjectData runs.
        ''' </summary>
        Public Sub New(ByVal index As Integer, ByVal tag As String)
            MyBase.New()

            m_ResourceUsers = New ResourceUserCollection(Me)

            m_Index = index
            m_Tag = tag
            m_Active = False

            m_IsNew = True
            m_SyncRoot = New Object
        End Sub

        ''' <summary>
        ''' The user collection and SyncRoot are NonSerialized, so they are recreated here; m_IsNew
        ''' keeps its default False, so a loaded resource is not new.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.new(info, context)

            m_ResourceUsers = New ResourceUserCollection(Me)
            m_SyncRoot = New Object
        End Sub

#End Region

#Region " Protected methods "

        ''' <summary>
        ''' Both event flavours are skipped together while events are suspended.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            If Not Me.EventsSuspended Then
                RaiseEvent PropertyChanged(Me, e)
                RaiseEvent ComponentModelPropertyChanged(Me, e)
            End If
        End Sub

        Public Sub NotifyPropertyChanged(e As PropertyChangedEventArgs)
            Me.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Lets code in the same assembly forward a measurement system change to derived types
        ''' through OnMeasurementSystemChanged.
        ''' </summary>
        Friend Sub NotifyMeasurementSystemChanged(newSystem As Network.Data.MeasurementSystem)
            Me.OnMeasurementSystemChanged(newSystem)
        End Sub

        Protected Overridable Sub OnMeasurementSystemChanged(newSystem As Network.Data.MeasurementSystem)
            'nothing to do here
        End Sub

        ''' <summary>
        ''' Order matters: the index is stored first so Me.Name recomputes the default name, users
        ''' are renamed, Name is reported, ILimitedResource users get the new index, then Index and
        ''' IndexChanged fire. Example: index 0 to 4 without a custom name turns "X 1" into "X 5";
        ''' with a custom name a Name event is still raised with equal old and new values.
        ''' </summary>
        Public Sub ChangeIndex(newIndex As Integer)
            Dim oldIndex As Integer, oldName As String, args As PropertyChangedEventArgs

            If m_Index <> newIndex Then
                oldIndex = m_Index
                oldName = Me.Name

                m_Index = newIndex
                args = New PropertyChangedEventArgs(Me, NameOf(Name), oldName, Me.Name)

                For Each resourceUser As ResourceUserInfo In Me.ResourceUsers
                    resourceUser.User.Name = Me.Name
                Next

                Me.OnPropertyChanged(args)

                Me.OnIndexChanged(oldIndex, newIndex)
                Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, NameOf(ResourceUsageInfo.Index), oldIndex, newIndex))
                RaiseEvent IndexChanged(Me, New ResourceIndexChangeEventArgs(Me, oldIndex, newIndex))
            End If
        End Sub

        ''' <summary>
        ''' Only users implementing ILimitedResource carry the index; other users are left alone.
        ''' </summary>
        Protected Overridable Sub OnIndexChanged(oldIndex As Integer, newIndex As Integer)
            For Each user As ResourceUserInfo In m_ResourceUsers
                If TypeOf user.User Is ILimitedResource Then
                    DirectCast(user.User, ILimitedResource).Index = newIndex
                End If
            Next
        End Sub

        ''' <summary>
        ''' Leaving a manager removes this resource from the old manager's UsedResources, but
        ''' nothing adds it to the new one, so the caller must do that; OnResourceManagerChanged
        ''' fires only when the manager really changes.
        ''' </summary>
        Public Overridable Sub SetResourceManager(ByVal manager As ResourceManager, ByVal setupResource As Boolean)
            Dim oldManager As ResourceManager

            'Note: no relation-related processing here.

            oldManager = m_ResourceManager
            If oldManager IsNot Nothing AndAlso manager IsNot oldManager Then
                If oldManager.UsedResources.Contains(Me) Then oldManager.UsedResources.Remove(Me)
            End If

            If oldManager IsNot manager Then
                m_ResourceManager = manager
                Me.OnResourceManagerChanged(oldManager, manager)
            End If

            'Setup resource after the resource manager just changed.
            If setupResource AndAlso Me.DevicePlatform IsNot Nothing Then
                ' Runs setup against the new manager's platform; with no manager or platform (for
                ' example after passing Nothing) setup is skipped.
                Me.ChangeDevicePlatform(Me.DevicePlatform)
            End If
        End Sub

        Protected Overridable Sub OnResourceManagerChanged(ByVal oldManager As ResourceManager, ByVal newManager As ResourceManager)
        End Sub

        ''' <summary>
        ''' Setup happens only when a manager is attached and the platform supports this runtime
        ''' type; any exception from setup is logged in the background and not rethrown.
        ''' </summary>
        Friend Sub ChangeDevicePlatform(newPlatform As Braretix.Gpl.Model.Platforms.Platform)
            'Just delegate the call to SetupResource, which handles the
            'initialization flag.
            If newPlatform IsNot Nothing AndAlso Me.ResourceManager IsNot Nothing AndAlso newPlatform.IsResourceSupported(Me.GetType) Then
                Try
                    Me.SetupResource()
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Method used after project loading.
        ''' </summary>
        Friend Sub SetupDeserializedSubResourceRelations()
            ' Requires ResourceManager to be set. Each entry is "type:index", the type being
            ' either a legacy type number mapped by LegacyResourceTypeManager or a type name for
            ' Type.GetType; for "SomeType:2" the manager resolves SomeType's resource with index 2
            ' and a SingleOwnership relation is added from this resource to it.
            Dim resourceInfos As String(), typeToUse As Type, index As Integer, destResource As ResourceUsageInfo, resourceTypeEnumNumberAsString As Integer

            If m_TemporarySubResourceParameters IsNot Nothing Then
                For Each Str As String In m_TemporarySubResourceParameters
                    resourceInfos = Str.Split({":"c}, StringSplitOptions.RemoveEmptyEntries)

                    ' Entries that do not split into exactly two non-empty parts are skipped
                    ' silently.
                    If resourceInfos.Length = 2 Then
                        If Integer.TryParse(resourceInfos(0), resourceTypeEnumNumberAsString) Then
                            typeToUse = LegacyResourceTypeManager.GetResourceTypeFromLegacyTypeNumber(resourceTypeEnumNumberAsString)
                        Else
                            typeToUse = Type.GetType(resourceInfos(0))
                        End If
                        index = CInt(resourceInfos(1))

                        destResource = Me.ResourceManager.GetResourceInfo(typeToUse, index, True)

                        Me.ResourceManager.AddRelation(Me, destResource, SingleOwnership)
                    End If
                Next

                ' Clearing makes a second call add no duplicate relations.
                Call m_TemporarySubResourceParameters.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Initializes the resource's attributes by calling InternalSetupResource.
        ''' </summary>
        ''' <remarks>
        ''' The InternalSetupResource is called <b>only</b> once.
        ''' It is designed to be used externally by the Device Configuration Editor,
        ''' or internally by an explicit SetupResource call.
        ''' 
        ''' A change in the platform will resets the initialization and triggers another
        ''' call to InternalSetupResource.
        ''' </remarks>
        Public Sub SetupResource()
            ' The flag is set before the call, so a re-entrant SetupResource from inside
            ' InternalSetupResource does nothing.
            If Not m_Initialized Then
                m_Initialized = True
                Me.InternalSetupResource()
            End If
        End Sub

        ''' <summary>
        ''' To be overriden and used by any class that requires attributes values
        ''' initialization.
        ''' </summary>
        ''' <remarks>
        ''' The logic put inside this method needs to be able to be called more than one time
        ''' on the same instance.
        ''' </remarks>
        Protected Overridable Sub InternalSetupResource()
        End Sub

#End Region

#Region " Serialization "

        ''' <summary>
        ''' NAME and DESC are written only when non-empty, which on load restores them to empty;
        ''' m_IsNew is cleared once the object has been saved.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            If Not String.IsNullOrEmpty(m_Name) Then info.AddValue("NAME", m_Name)
            If Not String.IsNullOrEmpty(m_Description) Then info.AddValue("DESC", m_Description)
            If m_ResourceFormat IsNot Nothing AndAlso m_ResourceUsers.Count = 0 Then
                ' Produces text such as T="Full.Type.Name" F="..."; the pattern in SetObjectData
                ' accepts only non-empty, quote-free values, so the format's text must fit that to
                ' be read back.
                Dim formatToSerialize = $"T=""{m_ResourceFormat.GetType.FullName}"" F=""{m_ResourceFormat.GetTextToSerialize()}"""
                info.AddValue("FORMAT", formatToSerialize)
            End If

            m_IsNew = False
        End Sub

        ''' <summary>
        ''' Each missing entry falls back to its default: empty name and description,
        ''' ResourceType.NotDefined for the legacy type.
        ''' </summary>
        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            Dim oldFormatSerialized As String, formatsParts As Match, resourcesCount As Integer

            MyBase.SetObjectData(info)

            Call SerializationTools.TryGetElementInSerializationInfo(info, "NAME", m_Name, String.Empty)
            Call SerializationTools.TryGetElementInSerializationInfo(info, "DESC", m_Description, String.Empty)
            Call SerializationTools.TryGetElementInSerializationInfo(info, "TYPE", m_LegacyType, ResourceType.NotDefined)

            'Get first the serialized format.
            oldFormatSerialized = String.Empty
            Call SerializationTools.TryGetElementInSerializationInfo(info, "FORMAT", oldFormatSerialized, String.Empty)

            If Not String.IsNullOrEmpty(oldFormatSerialized) Then
                Try
                    ' Any failure here (no match, a type that Type.GetType cannot resolve from the
                    ' stored name, a failing constructor or parse) is caught and leaves the
                    ' resource with no format.
                    formatsParts = Regex.Match(oldFormatSerialized, "T\=""(?<Type>[^""]+)""\s*F\=""(?<Format>[^""]+)""")
                    m_ResourceFormat = DirectCast(Activator.CreateInstance(Type.GetType(formatsParts.Groups("Type").Value)), PortFormat)
                    m_ResourceFormat.SetSerializedText(formatsParts.Groups("Format").Value)
                Catch ex As Exception
                    m_ResourceFormat = Nothing 'no format will be used for the resource
                End Try
            End If

            If SerializationTools.SerializationInfoContainsElementName(info, "SRC") Then
                Try
                    ' SRC holds the count, so SRC = 2 reads SR0 and SR1, and SRC = 0 reads
                    ' nothing; entries read before an exception stay in the list.
                    resourcesCount = info.GetInt32("SRC") - 1
                    For index As Integer = 0 To resourcesCount
                        'Bugfix: sub resources can't be created right away, as the platform may not exist
                        'right now. Save them temporary, and we'll create them after the project loading.
                        m_TemporarySubResourceParameters.Add(info.GetString("SR" & index))
                    Next
                Catch ex As Exception
                    'OK, do nothing.
                End Try
            End If
        End Sub

#End Region

#Region " User management "

        ''' <summary>
        ''' The count already includes the new user, so 1 means it is the first. The Manage methods
        ''' run before ConnectToUserEvents, so values pushed to the new user do not echo back;
        ''' temporary users are never subscribed, and the Removed handler uses the same test to keep
        ''' subscriptions balanced.
        ''' </summary>
        Protected Overridable Sub OnResourceUsersInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ResourceUserInfo)) Handles m_ResourceUsers.Inserted
            If Me.ResourceUsers.Count = 1 Then
                Me.ManageFirstUserAdded(e.Element)
            Else
                Me.ManageNewUserAdded(e.Element)
            End If

            If Not e.Element.IsTemporary Then
                Me.ConnectToUserEvents(e.Element)
            End If
        End Sub

        ''' <summary>
        ''' Unsubscribing happens before the last-user handling, so resets made there do not reach
        ''' the removed user's handlers.
        ''' </summary>
        Protected Overridable Sub OnResourceUsersRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of ResourceUserInfo)) Handles m_ResourceUsers.Removed
            If Not e.Element.IsTemporary Then
                Me.DisconnectFromUserEvents(e.Element)
            End If

            If Me.ResourceUsers.Count = 0 Then
                Me.ManageLastUserRemoved(e.Element)
            End If
        End Sub

        ''' <summary>
        ''' A rename or description edit on any subscribed user becomes the resource's value, and
        ''' the resource setters spread it to the other users.
        ''' </summary>
        Protected Overridable Sub OnResourceUserPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case NameOf(Name)
                    Me.Name = CStr(e.NewValue)

                Case NameOf(Description)
                    Me.Description = CStr(e.NewValue)
            End Select
        End Sub

        ''' <summary>
        ''' Copies the changed port's format to the same-named output port of every other Block
        ''' user, and updates m_ResourceFormat directly (not through the setter) only when the
        ''' primary port changed, so the setter's push is not repeated.
        ''' </summary>
        Private Sub OnResourceUserPortFormatChanged(sender As Object, e As PortFormatChangedEventArgs)
            If Not m_ModifyingValue Then
                m_ModifyingValue = True

                For Each user In Me.ResourceUsers
                    If TypeOf user.User Is Block AndAlso e.Port.Block IsNot user.User Then
                        ' Users without a port of that name are skipped.
                        Dim port = DirectCast(user.User, Block).OutputPorts.Item(e.Port.Name)
                        If port IsNot Nothing Then port.Format = e.NewFormat
                    End If
                Next

                m_ModifyingValue = False

                If e.Port.IsPrimary Then
                    Dim args = New PropertyChangedEventArgs(Me, NameOf(ResourceFormat), m_ResourceFormat, e.NewFormat)
                    m_ResourceFormat = e.NewFormat
                    OnPropertyChanged(args)
                End If

                ' The derived-type hook runs only for changes not caused by this object's own
                ' writes.
                Me.OnResourceUserPortFormatChanged(e)
            End If
        End Sub

        Protected Overridable Sub OnResourceUserPortFormatChanged(e As PortFormatChangedEventArgs)
        End Sub

        ''' <summary>
        ''' The pattern matches the type's display name with optional surrounding spaces and
        ''' optional trailing digits, ignoring case, so "x 7" and "X" both count as default-looking
        ''' names.
        ''' </summary>
        Protected Overridable Sub ManageFirstUserAdded(ByVal user As ResourceUserInfo)
            Dim resourceDisplayName, defaultResourceName As String
            Dim args As PropertyChangedEventArgs
            Dim oldName As String

            resourceDisplayName = ResourceManager.GetResourceDisplayName(Me.GetType)
            defaultResourceName = "^\s*" & resourceDisplayName & "\s*(\d+)?$"

            ' setting name
            If String.IsNullOrEmpty(m_Name) OrElse Regex.IsMatch(m_Name, defaultResourceName, RegexOptions.IgnoreCase) Then
                ' Example for a resource at index 1 ("X 2"): a user named "X 7" is renamed "X 2";
                ' a user named "Pump" makes "Pump" the resource name, and the setter's own Name
                ' event is followed by a second one from here.
                oldName = m_Name
                m_Name = String.Empty
                If Regex.IsMatch(user.User.Name, defaultResourceName, RegexOptions.IgnoreCase) Then
                    user.User.Name = GetDefaultNameToDisplay()
                Else
                    Me.Name = user.User.Name
                End If
                args = New PropertyChangedEventArgs(Me, NameOf(Name), oldName, Me.Name)
                OnPropertyChanged(args)
            Else
                ' A custom resource name wins over the user's name.
                user.User.Name = m_Name
            End If

            ' setting description
            If String.IsNullOrEmpty(m_Description) Then
                ' An empty resource description is taken from the user; otherwise the resource's
                ' description overwrites the user's.
                Me.Description = user.User.Description
            Else
                user.User.Description = m_Description
            End If

            If TypeOf user.User Is Block Then
                Dim port = DirectCast(user.User, Block).OutputPorts.PrimaryPort
                ' With no resource format yet, the primary port's format becomes the resource
                ' format; otherwise the port takes the resource format.
                If m_ResourceFormat Is Nothing Then
                    If port IsNot Nothing Then ResourceFormat = port.Format
                Else
                    If port IsNot Nothing Then port.Format = m_ResourceFormat
                End If
            End If

            Me.OnFirstUserAdded(user)
        End Sub

        Protected Overridable Sub OnFirstUserAdded(ByVal user As ResourceUserInfo)
        End Sub

        Protected Overridable Sub ManageLastUserRemoved(ByVal user As ResourceUserInfo)
            ' The derived-type hook runs before the reset below, so it still sees the old name,
            ' description and format.
            Me.OnLastUserRemoved(user)

            'Reset the attributes for the resource, if it is not a resource
            'used in dynamic mode.  If the resource is used in dynamic mode,
            'the settings will be kept so the user does not have to edit them each
            'time he has to add a new resource for the same purpose.
            If Me.DevicePlatform IsNot Nothing AndAlso
               (Me.DevicePlatform.GetResourceMode(Me.GetType) And ResourceMode.Dynamic) = 0 Then
                Me.Name = String.Empty
                Me.Description = String.Empty
                Me.ResourceFormat = Nothing
            End If
        End Sub

        Protected Overridable Sub OnLastUserRemoved(ByVal user As ResourceUserInfo)
        End Sub

        Protected Overridable Sub ManageNewUserAdded(ByVal user As ResourceUserInfo)
            ' Ports are first copied by name from another Block user, then name, description and
            ' primary format are pushed; the primary port gets m_ResourceFormat even when it is
            ' Nothing.
            If TypeOf user.User Is Block Then CopyBlockFormat(TryCast(user.User, Block))
            user.User.Name = Me.Name
            user.User.Description = m_Description

            If TypeOf user.User Is Block Then
                Dim port = DirectCast(user.User, Block).OutputPorts.PrimaryPort
                If port IsNot Nothing Then port.Format = m_ResourceFormat
            End If
        End Sub

        Protected Overridable Sub ConnectToUserEvents(ByVal user As ResourceUserInfo)
            ' Each subscription is tied to the user's runtime type; DisconnectFromUserEvents
            ' removes the same pair with the same type tests.
            If TypeOf user.User Is INotifyPropertyChanged Then AddHandler DirectCast(user.User, INotifyPropertyChanged).PropertyChanged, AddressOf OnResourceUserPropertyChanged
            If TypeOf user.User Is Block Then AddHandler DirectCast(user.User, Block).PortFormatChanged, AddressOf OnResourceUserPortFormatChanged
        End Sub

        Protected Overridable Sub DisconnectFromUserEvents(ByVal user As ResourceUserInfo)
            If TypeOf user.User Is INotifyPropertyChanged Then RemoveHandler DirectCast(user.User, INotifyPropertyChanged).PropertyChanged, AddressOf OnResourceUserPropertyChanged
            If TypeOf user.User Is Block Then RemoveHandler DirectCast(user.User, Block).PortFormatChanged, AddressOf OnResourceUserPortFormatChanged
        End Sub

#End Region

#Region " User Management - Additional "

        Public Function GetUsers(Of T)() As List(Of T)
            Return GetUsers(Of T)(Me, False)
        End Function

        Public Function GetUsers(Of T)(ByVal includeOwnedResourceUsers As Boolean) As List(Of T)
            Return GetUsers(Of T)(Me, includeOwnedResourceUsers)
        End Function

        ''' <summary>
        ''' Collects direct users of type T in collection order, then, if asked, recurses into each
        ''' resource this one owns as source, appending their users; includeOwnedResourceUsers
        ''' requires the resource to have a manager.
        ''' </summary>
        Public Shared Function GetUsers(Of T)(ByVal resource As ResourceUsageInfo, includeOwnedResourceUsers As Boolean) As List(Of T)
            Dim result As New List(Of T)(), ownedResourcesUsers As List(Of T)

            For Each user In resource.ResourceUsers
                If TypeOf user.User Is T Then
                    result.Add(DirectCast(user.User, T))
                End If
            Next

            If includeOwnedResourceUsers Then
                ' ToArray snapshots the relations before recursing into owned resources.
                For Each relation As ResourceRelationship In resource.ResourceManager.GetRelationsAsSource(resource).ToArray
                    If relation.IsOwnershipRelation Then
                        ownedResourcesUsers = GetUsers(Of T)(relation.ToResource, includeOwnedResourceUsers)
                        If ownedResourcesUsers.Count <> 0 Then result.AddRange(ownedResourcesUsers)
                    End If
                Next
            End If

            Return result
        End Function

#End Region

#Region " Format Management "

        ''' <summary>
        ''' Clearing first forces a real change, so the new format is pushed and reported even when
        ''' it equals the current one.
        ''' </summary>
        Protected Sub ResetResourceFormat(ByVal format As PortFormat)
            If Me.ResourceFormat IsNot Nothing Then Me.ResourceFormat = Nothing
            Me.ResourceFormat = format
        End Sub

        Protected Sub DistributePortFormats()
            Dim firstBlock As Block

            ' The first Block user in collection order is the template; every other Block user's
            ' output ports are overwritten by position, so they need at least as many output ports
            ' as that template.
            If Not m_ModifyingValue AndAlso m_ResourceUsers.Count >= 2 Then
                m_ModifyingValue = True

                firstBlock = Nothing

                For Each user As ResourceUserInfo In Me.ResourceUsers
                    If TypeOf user.User Is Block Then
                        If firstBlock Is Nothing Then
                            firstBlock = DirectCast(user.User, Block)
                        Else
                            For portIndex As Integer = 0 To firstBlock.OutputPorts.Count - 1
                                DirectCast(user.User, Block).OutputPorts(portIndex).Format = firstBlock.OutputPorts(portIndex).Format
                            Next
                        End If
                    End If
                Next

                m_ModifyingValue = False
            End If
        End Sub

        ''' <summary>
        ''' The source is the first Block user other than toBlock; formats are copied by port name,
        ''' and ports toBlock lacks are skipped. With no other Block user nothing is copied.
        ''' </summary>
        Public Sub CopyBlockFormat(ByVal toBlock As Block)
            'Update the current block with the first automatically bounded block if any (copy format)
            Dim fromBlock As Block = Nothing

            Dim toPort As IPort

            m_ModifyingValue = True

            For Each user As ResourceUserInfo In Me.ResourceUsers

                ' This will only affect if there is at least on USED by.
                ' Which could be the right output format of the object triggering this change.
                If toBlock IsNot user.User AndAlso TypeOf user.User Is Block Then
                    fromBlock = DirectCast(user.User, Block)
                    Exit For
                End If
            Next

            If fromBlock IsNot Nothing Then
                For Each fromPort As IPort In fromBlock.OutputPorts
                    toPort = toBlock.OutputPorts(fromPort.Name)
                    If toPort IsNot Nothing Then
                        toPort.Format = fromPort.Format
                    End If
                Next
            End If

            m_ModifyingValue = False
        End Sub

        ''' <summary>
        ''' Ports whose names are not keys in the dictionary keep their current format; non-Block
        ''' users are ignored.
        ''' </summary>
        Public Sub ApplyFormatsToUsers(ByVal formats As Dictionary(Of String, PortFormat))
            Dim block As Block

            m_ModifyingValue = True
            For Each user In Me.ResourceUsers
                block = TryCast(user.User, Block)

                If block IsNot Nothing Then
                    For Each port In block.OutputPorts
                        If formats.ContainsKey(port.Name) Then
                            port.Format = formats(port.Name)
                        End If
                    Next
                End If
            Next
            m_ModifyingValue = False
        End Sub

#End Region

#Region " Relations management "

        ''' <summary>
        ''' Walks users from last to first, so the loop stays valid if releasing an index removes a
        ''' user from the collection; afterwards the resource leaves UsedResources. Without a
        ''' manager nothing happens.
        ''' </summary>
        Public Overridable Sub Delete()
            If Me.ResourceManager IsNot Nothing Then
                For usersIndex As Integer = Me.ResourceUsers.Count - 1 To 0 Step -1
                    Me.ResourceManager.ReleaseResourceIndex(Me.GetType, Me.Index, Me.ResourceUsers(usersIndex).User)
                Next

                'Release resource from resource manager
                Me.ResourceManager.UsedResources.Remove(Me)
            End If
        End Sub

        ''' <summary>
        ''' Hook for derived types when the manager adds a relation involving this resource.
        ''' </summary>
        Protected Friend Overridable Sub NotifyRelationAdded(relation As ResourceRelationship)

        End Sub

        Protected Friend Overridable Sub NotifyRelationRemoved(relation As ResourceRelationship)

        End Sub

        ''' <summary>
        ''' Without a manager the list-returning overloads give an empty list rather than Nothing.
        ''' </summary>
        Public Function GetRelationsAsSource() As List(Of ResourceRelationship)
            If Me.ResourceManager Is Nothing Then Return New List(Of ResourceRelationship)
            Return Me.ResourceManager.GetRelationsAsSource(Me)
        End Function

        Public Function GetRelationsAsSource(toResourceType As Type) As List(Of ResourceRelationship)
            If Me.ResourceManager Is Nothing Then Return New List(Of ResourceRelationship)
            Return Me.ResourceManager.GetRelationsAsSource(Me, toResourceType)
        End Function

        ''' <summary>
        ''' Returns the first relation from this resource whose target has the given index, or
        ''' Nothing.
        ''' </summary>
        Public Function GetRelationsAsSource(toResourceType As Type, index As Integer) As ResourceRelationship
            If Me.ResourceManager Is Nothing Then Return Nothing

            For Each relation In Me.ResourceManager.GetRelationsAsSource(Me, toResourceType)
                If relation.ToResource.Index = index Then Return relation
            Next

            Return Nothing
        End Function

        Public Function GetRelationsAsTarget() As List(Of ResourceRelationship)
            If Me.ResourceManager Is Nothing Then Return New List(Of ResourceRelationship)
            Return Me.ResourceManager.GetRelationsAsTarget(Me)
        End Function

        Public Function GetRelationsAsTarget(fromResourceType As Type) As List(Of ResourceRelationship)
            If Me.ResourceManager Is Nothing Then Return New List(Of ResourceRelationship)
            Return Me.ResourceManager.GetRelationsAsTarget(Me, fromResourceType)
        End Function

        Public Function GetAllRelations() As List(Of ResourceRelationship)
            If Me.ResourceManager Is Nothing Then Return New List(Of ResourceRelationship)
            Return Me.ResourceManager.GetAllRelations(Me)
        End Function

        ''' <summary>
        ''' Owned means involved in any mutual ownership, on either side, or the target of a single
        ''' ownership; being the owner of a single ownership does not count.
        ''' </summary>
        Public Function IsOwnedResource() As Boolean
            For Each r As ResourceRelationship In Me.GetAllRelations
                If r.IsOwnershipRelation Then
                    If r.Type = MutualOwnership Then
                        Return True
                    ElseIf r.Type = SingleOwnership AndAlso r.ToResource Is Me Then
                        Return True
                    End If
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' An owned resource cannot be renumbered and must be swapped instead.
        ''' </summary>
        Public Overridable Function CanBeRenumbered() As Boolean
            Return Not Me.MustBeSwapped()
        End Function

        Public Overridable Function MustBeSwapped() As Boolean
            Return Me.IsOwnedResource
        End Function

        ''' <summary>
        ''' Swapping needs a manager, a platform allowing more than one instance of this type, and a
        ''' resource that is not owned; it reads the platform through the manager's project
        ''' directly.
        ''' </summary>
        Public Overridable Function CanBeSwapped() As Boolean
            If Me.m_ResourceManager Is Nothing Then Return False
            If Me.m_ResourceManager.Project.DevicePlatform.GetMaximumNumberOfResource(Me.GetType) <= 1 Then Return False
            If Me.IsOwnedResource Then Return False

            Return True
        End Function

#End Region

#Region " LEDI info "

        ''' <summary>
        ''' With no platform the resource counts as multi-instance, so a number is always appended.
        ''' Example: index 0 gives "X 1" when the maximum is 4, but "X" when it is 1; the + binds
        ''' tighter than &amp;, so Index + 1 is computed first.
        ''' </summary>
        Public Overridable Function GetDefaultNameToDisplay() As String
            Dim isSingleInstanceResource As Boolean

            If Me.DevicePlatform IsNot Nothing Then
                isSingleInstanceResource = Me.DevicePlatform.GetMaximumNumberOfResource(Me.GetType) <= 1
            End If

            If isSingleInstanceResource Then
                Return ResourceManager.GetResourceDisplayName(Me.GetType)
            Else
                Return ResourceManager.GetResourceDisplayName(Me.GetType) & " " & Me.Index + 1
            End If
        End Function

        Public Overridable Function GetIndexToDisplay() As Integer
            Return Me.Index + 1
        End Function

        Public Overridable Function GetImage() As System.Drawing.Image
            ' Types without ResourceBlockInfoAttribute, declared or inherited, have no image.
            If Not [GetType]().IsDefined(GetType(ResourceBlockInfoAttribute), True) Then Return Nothing


            ' Uses the first matching attribute, and its Block's image converted by
            ' ConverBlockImageToResourceColorScheme.
            Dim imageAttribute As ResourceBlockInfoAttribute = DirectCast(Me.GetType().GetCustomAttributes(GetType(ResourceBlockInfoAttribute), True)(0), ResourceBlockInfoAttribute)

            Return ConverBlockImageToResourceColorScheme(imageAttribute.Block)
        End Function

        ''' <summary>
        ''' Convert a block's image to the resource's color scheme
        ''' </summary>
        ''' <param name="block">Block that has the image to convert</param>
        Public Function ConverBlockImageToResourceColorScheme(block As Block) As System.Drawing.Image
            Return ConvertImageToResourceColorScheme(block.GetImage, block.GetType)
        End Function

        ''' <summary>
        ''' Passes no type, so the result is converted each time and never cached.
        ''' </summary>
        Public Shared Function ConvertImageToResourceColorScheme(sourceImage As System.Drawing.Image) As System.Drawing.Image
            Return ConvertImageToResourceColorScheme(sourceImage, Nothing)
        End Function

        ''' <summary>
        ''' Returns Nothing for no image and the image unchanged unless Block has the "ChangeImage"
        ''' customizable property. With a type given, the converted image is cached under that type
        ''' as "ImageReversed" and later calls return the cache. The color is black unless
        ''' "ChangeBlockImageColorInTree" exists, in which case "BlockImageColorInTree" is used.
        ''' </summary>
        Public Shared Function ConvertImageToResourceColorScheme(sourceImage As System.Drawing.Image, associatedObjectType As Type) As System.Drawing.Image
            If sourceImage Is Nothing Then Return Nothing

            'Should the image be changed in tree.
            If Not CustomizablePropertyManager.Exists(GetType(Block), "ChangeImage") Then Return sourceImage

            'Propertie to check if the image is already encounter before.
            If associatedObjectType IsNot Nothing AndAlso CustomizablePropertyManager.Exists(associatedObjectType, "ImageReversed") Then Return CType(CustomizablePropertyManager.GetPropertyValue(associatedObjectType, "ImageReversed"), System.Drawing.Image)

            Dim backgroundColor As System.Drawing.Color = System.Drawing.Color.Black
            Dim image As System.Drawing.Image

            'Do not change context brush color, if defined otherwise it stays to black.
            If CustomizablePropertyManager.Exists(GetType(Block), "ChangeBlockImageColorInTree") Then backgroundColor = CType(CustomizablePropertyManager.GetPropertyValue(GetType(Block), "BlockImageColorInTree"), System.Drawing.Color)

            image = ImageTools.ConvertToColor(sourceImage, backgroundColor)

            If associatedObjectType IsNot Nothing Then CustomizablePropertyManager.AddPropertyValue(associatedObjectType, "ImageReversed", image)
            Return image
        End Function

#End Region

#Region " Update management "

        ''' <summary>
        ''' A second BeginUpdate before EndUpdate does nothing, and the first EndUpdate ends the
        ''' batch; the start event is skipped while events are suspended.
        ''' </summary>
        Public Overridable Sub BeginUpdate()
            If Not m_InUpdate Then
                m_InUpdate = True

                If Not Me.EventsSuspended Then
                    RaiseEvent BatchUpdateStarted(Me, EventArgs.Empty)
                End If
            End If
        End Sub

        Public Overridable Sub EndUpdate()
            If m_InUpdate Then
                m_InUpdate = False

                If Not Me.EventsSuspended Then
                    RaiseEvent BatchUpdateFinished(Me, EventArgs.Empty)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Not counted: one ResumeEvents undoes any number of SuspendEvents calls.
        ''' </summary>
        Public Sub SuspendEvents()
            m_EventsSuspended = True
        End Sub

        Public Sub ResumeEvents()
            m_EventsSuspended = False
        End Sub

        ''' <summary>
        ''' Throws InvalidOperationException when the resource is not attached to a project.
        ''' </summary>
        Public Function BuildQuery(ByVal options As QueryBuildingOptions) As String Implements IQueryableTarget.BuildQuery
            If Me.QueryManager Is Nothing Then
                Throw New InvalidOperationException("Missing query manager.")
            End If

            Return Me.QueryManager.BuildObjectQuery(Me, options)
        End Function

        Public Overridable Sub ChangeResourceIndexValidation(resource As ResourceUsageInfo)
            ' Requires the exact same runtime type; a derived type and its base type cannot be
            ' swapped.
            If Not resource.GetType Is Me.GetType Then _
                Throw New Exception($"These objects cannot be swapped.{Environment.NewLine}{Environment.NewLine}'{Me.Name}' is {ResourceManager.GetResourceDisplayName(Me.GetType)}, '{resource.Name}' is {ResourceManager.GetResourceDisplayName(resource.GetType)}.")
        End Sub

        Public Overridable Sub ChangeResourceIndexValidation(toIndex As Integer)
            ' Requires a DevicePlatform; both bounds are zero-based and inclusive.
            Dim minimumIndex As Integer = DevicePlatform.GetResourceMinimumIndex(Me.GetType)
            Dim maximumIndex As Integer = DevicePlatform.GetResourceMaximumIndex(Me.GetType)

            Select Case toIndex
                Case minimumIndex To maximumIndex
                    Return
                Case Else
                    ' Displayed numbers add 1. Example: min 0, max 7 and toIndex 8 reports number
                    ' 9 outside [min: 1, max: 8].
                    Throw New Exception($"Resource '{ResourceManager.GetResourceDisplayName(Me.GetType)}': The new number '{toIndex + 1}' is out of range [min: {minimumIndex + 1}, max: {maximumIndex + 1}].")
            End Select
        End Sub

        ''' <summary>
        ''' Hook for derived types; this base version changes nothing.
        ''' </summary>
        Public Overridable Sub ResetConfiguration()

        End Sub

#End Region

        ''' <summary>
        ''' Signature of IndexChanged; the arguments carry the resource with its old and new
        ''' indexes.
        ''' </summary>
        Public Delegate Sub IndexChangedEventHandler(ByVal sender As Object, ByVal e As ResourceIndexChangeEventArgs)
    End Class
End Namespace
