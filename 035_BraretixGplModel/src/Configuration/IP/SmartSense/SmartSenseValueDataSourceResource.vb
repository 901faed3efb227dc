' Defines SmartSense value data sources: an abstract base holding a manual-change flag, a variant
' that picks a project resource by type and instance, and a variant that picks an internal value.
' The resource variant stores the selected type as a full type name and exposes it as an integer
' index through a property whose getter and setter translate the name through the type manager.
' That manager is found through the nearest owner implementing ISmartSenseValueManagerProvider, so
' with no such owner the index reads -1 and writes are dropped. A type change rebuilds the
' instance list provider and the write-priority operational state. A backup of the name follows
' the Save, Cancel and HasChanged editing cycle.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP.SmartSense

    ''' <summary>
    ''' Represents the SmartSense MSV Resource as a ValueDataSource component.
    ''' </summary>
    <Serializable()>
    <ObjectXmlWriter(GetType(SmartSenseValueDataSourceResourceXmlWriter))>
    Public Class SmartSenseValueDataSourceResource
        Inherits SmartSenseValueDataSource

        ''' <summary>
        ''' Used as the DefaultValue of WritePriority and equal to the upper bound of its Range(1,
        ''' 16).
        ''' </summary>
        Public Const DefaultWritePriority As Integer = 16

        ''' <summary>
        ''' Stores the full bacnet object type name corresponding to the resource type index.
        ''' This string is reported once the resource type index has been translated.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("ResourceType")>
        Private m_ResourceTypeFullName As String


        ''' <summary>
        ''' Stores a backup of the full bacnet object type name corresponding to the resource type index.
        ''' Only useful when editing the properties such as in the properties grid and requiring a cancellation of the modifications.
        ''' </summary>
        <NonSerialized()>
        Private m_ResourceTypeFullNameBackup As String

#Region " Ownership "

        ''' <summary>
        ''' Gets the Project object to which this DataSource belongs.
        ''' </summary>
        Public ReadOnly Property Project As Model.Project
            Get
                ' Nothing whenever no value manager can be reached through the ownership chain.
                Return ValueManager?.Project
            End Get
        End Property

        Private ReadOnly Property ValueManager As SmartSenseValueManager
            Get
                ' Resolved again on every access, so the result follows the current owner and is
                ' Nothing once the object is detached.
                Dim valueManagerProvider As ISmartSenseValueManagerProvider = Me.NearestOwner(Of ISmartSenseValueManagerProvider)()
                Return valueManagerProvider?.ValueManager
            End Get
        End Property

        Private ReadOnly Property DataSourceResourceTypeManager As SmartSenseDataSourceResourceTypeManager
            Get
                ' Null-propagating, so every caller below must handle a Nothing manager.
                Return ValueManager?.DataSourceResourceTypeManager
            End Get
        End Property

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets or sets the index of the selected resource type.
        ''' </summary>
        ''' <remarks>
        ''' Index value is from 0 up to the total number of resource types -1.
        ''' </remarks>
        <Category("Data Source")>
        <SerializableProperty(False)>
        <DisplayName("Resource type")>
        <CustomEnumProvider("OnGetProjectResourceTypes", False, True, True)>
        <Operational(True)>
        <XmlRepresentation(XmlRepresentation.AsAttribute)>
        <XmlElementName("ObjectType")>
        Public ReadOnly Property ResourceTypeIndex As CustomGenericProperty(Of Integer)
            Get
                ' Registered in InitializeProperties with GetResourceTypeIndex and
                ' SetResourceTypeIndex as delegates, so Value is computed from
                ' m_ResourceTypeFullName on each read rather than stored; the enum values it
                ' accepts come from OnGetProjectResourceTypes.
                Return DirectCast(Me.Properties("ResourceTypeIndex"), CustomGenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the selected resource instance.
        ''' </summary>
        <Category("Data Source")>
        <DisplayName("Resource instance")>
        <XmlElementName("ObjectIdentifier")>
        <Range(0, 4194303)> 'The instance number range is from 0 to 4194303
        <CustomEnumProvider("OnGetProjectResourceInstances", False, True, True)>
        <Operational(True)>
        <XmlRepresentation(XmlRepresentation.AsAttribute)>
        Public ReadOnly Property ResourceInstance As GenericProperty(Of Integer)
            Get
                ' The declarative CustomEnumProvider above is replaced at setup and on every type
                ' change by AssignResourceInstanceAttributes, so the offered list matches the
                ' currently selected type.
                Return Me.Properties("ResourceInstance")
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the priority to use when writing object values.
        ''' </summary>
        ''' <remarks>
        ''' Only applicable to Analog Output and Binary Output resources.
        ''' </remarks>
        <Category("Data Source")>
        <DisplayName("Write priority")>
        <DefaultValue(DefaultWritePriority)>
        <Range(1, 16)> 'The priority may be from 1 to 16. 
        <Operational(False)>
        <XmlRepresentation(XmlRepresentation.AsAttribute)>
        Public ReadOnly Property WritePriority As GenericProperty(Of Integer)
            Get
                ' Declared non-operational here, but AssignWritePriorityAttributes adds an
                ' OperationalAttribute computed from IsWritePriorityApplicable.
                Return Me.Properties("WritePriority")
            End Get
        End Property

        ''' <summary>
        ''' Gets the full bacnet object type name of the selected resource type.
        ''' </summary>
        Public ReadOnly Property ResourceTypeFullName As String
            Get
                ' Returns the stored name directly, without a manager lookup, so it stays readable
                ' while detached.
                Return m_ResourceTypeFullName
            End Get
        End Property

#End Region

#Region " Construction "

        Public Sub New()

            ' Both fields start equal, so a new object reports no type change from HasChanged.
            m_ResourceTypeFullName = String.Empty
            m_ResourceTypeFullNameBackup = String.Empty
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            ' The base constructor runs first; both fields are then set to the same value so the
            ' backup and the current name agree.
            MyBase.New(info, context)

            m_ResourceTypeFullName = String.Empty
            m_ResourceTypeFullNameBackup = String.Empty
        End Sub

#End Region

#Region " Serialization "

        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As Braretix.Shared.Serialization.DeserializationStreamingContext)

            MyBase.OnDeserializationProcessCompleted(context)
            ' Re-synchronises the backup with the loaded name, so a freshly loaded object does not
            ' report its resource type as changed.
            InitChanges()
        End Sub

#End Region

#Region " Property Management "

        Protected Overrides Sub InitializeProperties()

            MyBase.InitializeProperties()

            ' Only the index uses getter and setter delegates; instance and priority are plain
            ' stored values.
            Me.AddProperty(New CustomGenericProperty(Of Integer)(Me, "ResourceTypeIndex", AddressOf GetResourceTypeIndex, AddressOf SetResourceTypeIndex))
            Me.AddProperty(New GenericProperty(Of Integer)(Me, "ResourceInstance"))
            Me.AddProperty(New GenericProperty(Of Integer)(Me, "WritePriority"))
        End Sub

        Public Overrides Sub SetupDataSource()

            MyBase.SetupDataSource()

            ' Provider and operational attributes are bound to this instance's methods, so they
            ' are assigned here rather than relying only on the declared attributes.
            AssignResourceInstanceAttributes()
            AssignWritePriorityAttributes()
        End Sub

        ''' <summary>
        ''' Filters out re-entrant changes raised while ManualChange is set, changes whose old and
        ''' new values are equal, and changes fired during deserialization.
        ''' </summary>
        Private Function ShouldHandleChange(ByVal e As PropertyValueChangedEventArgs) As Boolean

            'We don't have to handle the change if...
            If Me.ManualChange Then Return False
            'The new value is the same as the old one
            If Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then Return False
            'If we're in a deserialization process
            If Me.InDeserializationProcess Then Return False

            Return True
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)

            If ShouldHandleChange(e) Then

                Try

                    ' Only a resource-type change triggers a reaction; ManualChange keeps changes
                    ' raised by that reaction from being handled again, and Finally clears it even
                    ' if handling throws.
                    If e.RootEvent.Property Is Me.ResourceTypeIndex Then

                        'Execute the changes manually
                        Me.ManualChange = True

                        'Handle the change
                        HandleResourceTypeChange()
                    End If

                Finally

                    'Stop executing the changes manually
                    Me.ManualChange = False

                End Try
            End If

            ' The base notification runs whether or not this class handled the change.
            MyBase.OnPropertyChanged(e)
        End Sub

        Private Sub HandleResourceTypeChange()

            'Handle the change
            Me.AssignResourceInstanceAttributes()
            Me.AssignWritePriorityAttributes()
        End Sub

        Private Sub AssignResourceInstanceAttributes()

            ' Removing first leaves exactly one provider attribute on the property.
            Me.ResourceInstance.RemoveAttribute(Of CustomEnumProviderAttribute)()
            Me.ResourceInstance.AddAttribute(New CustomEnumProviderAttribute(AddressOf Me.OnGetProjectResourceInstances, True, True))
        End Sub

        Private Sub AssignWritePriorityAttributes()

            ' IsWritePriorityApplicable is evaluated now, so the attribute reflects the type
            ' selected at the time of the call; HandleResourceTypeChange calls this again on each
            ' type change.
            Me.WritePriority.AddAttribute(New OperationalAttribute(IsWritePriorityApplicable))
        End Sub

        Private Function GetResourceTypeIndex() As Integer

            Dim manager As SmartSenseDataSourceResourceTypeManager = Me.DataSourceResourceTypeManager

            ' -1 signals that no manager is reachable; how an unknown name maps is left to the
            ' manager.
            If manager Is Nothing Then Return -1
            Return manager.GetDataSourceResourceTypeIndexFromFullName(m_ResourceTypeFullName)
        End Function

        Private Sub SetResourceTypeIndex(ByVal value As Integer)

            Dim manager As SmartSenseDataSourceResourceTypeManager = Me.DataSourceResourceTypeManager

            ' Without a manager the assignment is silently dropped and no events are raised.
            If manager Is Nothing Then Return

            'Get the current resource type index
            Dim previousIndex As Integer = manager.GetDataSourceResourceTypeIndexFromFullName(m_ResourceTypeFullName)

            Dim newResourceTypeFullName As String = manager.GetDataSourceResourceTypeFullNameFromIndex(value)

            'Notify the property value is changing
            Me.NotifyPropertyValueChanging(Me.ResourceTypeIndex, New PropertyValueChangingEventArgs(Me.ResourceTypeIndex, previousIndex, value))

            'Change the value
            m_ResourceTypeFullNameBackup = m_ResourceTypeFullName
            m_ResourceTypeFullName = newResourceTypeFullName

            'Notify the property value changed
            Me.NotifyPropertyValueChanged(Me.ResourceTypeIndex, New PropertyValueChangedEventArgs(Me.ResourceTypeIndex, previousIndex, value))
        End Sub

        Public Function GetResourceTypeFullName() As String

            Return m_ResourceTypeFullName
        End Function

        ''' <summary>
        ''' Bypasses the index setter: it raises no Changing event and leaves the backup untouched,
        ''' and it reads the index through the getter before and after so the Changed event carries
        ''' indices rather than names. If both indices match, for example 2 and 2,
        ''' ShouldHandleChange rejects the event as a no-op.
        ''' </summary>
        Public Sub SetResourceTypeFullName(ByVal resourceTypeFullName As String)

            'Get previous value
            Dim previousTypeIndex As Integer = Me.ResourceTypeIndex.Value

            'Change the value
            m_ResourceTypeFullName = resourceTypeFullName

            'Get new value
            Dim newTypeIndex As Integer = Me.ResourceTypeIndex.Value

            'Raise the event
            Me.NotifyPropertyValueChanged(Me.ResourceTypeIndex, New PropertyValueChangedEventArgs(Me.ResourceTypeIndex, previousTypeIndex, newTypeIndex))
        End Sub

        ''' <summary>
        ''' Returns Nothing unless the manager, project, project resource manager, resolved type and
        ''' its ResourceType all exist.
        ''' </summary>
        Public Function GetResourceInfo() As ResourceUsageInfo

            Dim manager As SmartSenseDataSourceResourceTypeManager = Me.DataSourceResourceTypeManager

            If manager IsNot Nothing Then

                Dim resourceType As SmartSenseDataSourceResourceType = manager.GetDataSourceResourceTypeFromIndex(Me.ResourceTypeIndex.Value)
                Dim resourceInstance As Integer = Me.ResourceInstance.Value

                If (Me.Project Is Nothing OrElse
                            Me.Project.ResourceManager Is Nothing OrElse
                            resourceType Is Nothing OrElse
                            resourceType.ResourceType Is Nothing) Then Return Nothing

                ' The instance number is passed as stored and is not checked against the list from
                ' OnGetProjectResourceInstances.
                Return Project.ResourceManager.GetResourceInfo(resourceType.ResourceType, resourceInstance)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' False when detached or when the index resolves to no type.
        ''' </summary>
        Public Function IsWritePriorityApplicable() As Boolean

            Dim manager As SmartSenseDataSourceResourceTypeManager = Me.DataSourceResourceTypeManager

            If manager IsNot Nothing Then

                Dim resourceType As SmartSenseDataSourceResourceType = manager.GetDataSourceResourceTypeFromIndex(Me.ResourceTypeIndex.Value)

                If resourceType IsNot Nothing Then

                    ' True for BacnetIPObjectValueResource and any type derived from it.
                    If GetType(BacnetIPObjectValueResource).IsAssignableFrom(resourceType.ResourceType) Then Return True
                End If
            End If

            Return False
        End Function

#End Region

#Region "Property Values Provider"

        ''' <summary>
        ''' Called by name through the CustomEnumProvider attribute on ResourceTypeIndex.
        ''' </summary>
        Private Function OnGetProjectResourceTypes(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)

            Dim members As New List(Of PropertyEnumMember)
            Dim manager As SmartSenseDataSourceResourceTypeManager = Me.DataSourceResourceTypeManager

            If manager IsNot Nothing Then

                For Each resourceType As SmartSenseDataSourceResourceType In manager.GetProjectDataSourceResourceTypes(Project)

                    ' Member values are positions in the full DataSourceResourceTypes list, not in
                    ' the project-filtered list, so they match what SetResourceTypeIndex expects;
                    ' if the project offers only the third and fifth types, the values are 2 and
                    ' 4.
                    members.Add(New PropertyEnumMember(manager.DataSourceResourceTypes.IndexOf(resourceType), resourceType.ResourceTypeDescription))
                Next

                'Sort the values alphabetically
                If prop.HasAttribute(Of CustomEnumProviderAttribute)() AndAlso prop.GetAttribute(Of CustomEnumProviderAttribute)().SortMembers = True Then

                    ' Sorting by display name changes only the order, not the member values.
                    members = members.OrderBy(Function(member As PropertyEnumMember) member.Name).ToList
                End If
            End If

            Return members
        End Function

        Private Function OnGetProjectResourceInstances(ByVal prop As ObjectProperty) As List(Of PropertyEnumMember)

            Dim members As New List(Of PropertyEnumMember)
            Dim manager As SmartSenseDataSourceResourceTypeManager = Me.DataSourceResourceTypeManager

            If manager IsNot Nothing Then

                ' Instances are listed only for the type currently selected, so this list changes
                ' whenever the type index changes.
                Dim resourceType As SmartSenseDataSourceResourceType = manager.GetDataSourceResourceTypeFromIndex(Me.ResourceTypeIndex.Value)
                If resourceType IsNot Nothing Then

                    ' A shared method on the manager type, given the current Project, which may be
                    ' Nothing.
                    For Each resource As ResourceUsageInfo In SmartSenseDataSourceResourceTypeManager.GetProjectDataSourceResourceInstances(Project, resourceType.ResourceType)

                        members.Add(New PropertyEnumMember(resource.Index, resource.Name))
                    Next

                    'Sort the values alphabetically
                    If prop.HasAttribute(Of CustomEnumProviderAttribute)() AndAlso prop.GetAttribute(Of CustomEnumProviderAttribute)().SortMembers = True Then

                        members = members.OrderBy(Function(member As PropertyEnumMember) member.Name).ToList
                    End If
                End If
            End If

            Return members
        End Function

#End Region

#Region " Saving Management "

        ''' <summary>
        ''' The backup takes the current name before the base save, so HasChanged then reports no
        ''' type change.
        ''' </summary>
        Public Overrides Sub Save()

            m_ResourceTypeFullNameBackup = m_ResourceTypeFullName

            'Do the base object save
            MyBase.Save()
        End Sub

        Public Overrides Sub Cancel()

            ' Restores the name saved in the backup before the base reverts its own properties.
            m_ResourceTypeFullName = m_ResourceTypeFullNameBackup

            'Do the base object cancel
            MyBase.Cancel()
        End Sub

        Public Overrides Function HasChanged() As Boolean

            ' String.Compare here is culture-aware and case-sensitive; the object counts as
            ' changed if the names differ or the base reports a change.
            Return (String.Compare(m_ResourceTypeFullNameBackup, m_ResourceTypeFullName) <> 0) OrElse MyBase.HasChanged()
        End Function

        ''' <summary>
        ''' Resets the change baseline without raising events or touching base state.
        ''' </summary>
        Public Sub InitChanges()

            m_ResourceTypeFullNameBackup = m_ResourceTypeFullName
        End Sub

#End Region

#Region " Copy Management "

        Public Overrides Sub CopyPropertyTo(ByVal source As ObjectProperty, ByVal target As ObjectProperty)

            ' The index is copied as a full name, so the target recomputes its own index through
            ' its own manager; any other property or target type goes to the base copy.
            If source Is Me.ResourceTypeIndex AndAlso _
                TypeOf target.Owner Is SmartSenseValueDataSourceResource Then

                'Get the property owner
                CType(target.Owner, SmartSenseValueDataSourceResource).SetResourceTypeFullName(Me.GetResourceTypeFullName())
            Else

                'Call base method
                MyBase.CopyPropertyTo(source, target)
            End If
        End Sub

#End Region

        Public Overrides Sub ValidateProperty(ByVal prop As ObjectProperty)

            'Validate only if we don't disable property validation
            If prop IsNot Me.ResourceTypeIndex AndAlso
                prop IsNot Me.ResourceInstance OrElse
                Me.PropertyValidatorsEnabled Then MyBase.ValidateProperty(prop)
        End Sub
    End Class

    ''' <summary>
    ''' Represents the SmartSense IC Variable as a ValueDataSource component.
    ''' </summary>
    <Serializable()>
    <ObjectXmlWriter(GetType(SmartSenseValueDataSourceInternalXmlWriter))>
    Public Class SmartSenseValueDataSourceInternal
        Inherits SmartSenseValueDataSource

#Region " Properties "

        ''' <summary>
        ''' Gets or sets the selected resource instance.
        ''' </summary>
        <Category("Data Source")>
        <DisplayName("Object")>
        <DefaultValue(0)>
        <XmlElementName("ObjectIdentifier")>
        <Range(0, 4194303)> 'The instance number range is from 0 to 4194303
        <Operational(False, PropertyOperationState.Hidden)>
        <XmlVisible(False)>
        <BindableProperty(False)>
        Public ReadOnly Property ObjectInstance As GenericProperty(Of SmartSenseInternalValues)
            Get
                ' Typed as SmartSenseInternalValues; its attributes hide it, keep it out of XML
                ' and make it non-bindable.
                Return Me.Properties("ObjectInstance")
            End Get
        End Property

#End Region

#Region " Construction "

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Passes through to the base for deserialization; this class holds no fields of its own.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)
        End Sub

#End Region

#Region " Property Management "

        Protected Overrides Sub InitializeProperties()

            MyBase.InitializeProperties()

            ' Registered under the same key the ObjectInstance getter reads.
            Me.AddProperty(New GenericProperty(Of SmartSenseInternalValues)(Me, "ObjectInstance"))
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Represents a ValueDataSource component for SmartSense.
    ''' </summary>
    <Serializable()>
    <ObjectXmlWriter(GetType(SmartSenseValueDataSourceXmlWriter))>
    Public MustInherit Class SmartSenseValueDataSource
        Inherits Braretix.Shared.Properties.Component

        ''' <summary>
        ''' Marked NonSerialized, so it is False again after deserialization.
        ''' </summary>
        <NonSerialized()>
        Private m_ManualChange As Boolean

#Region " Constructor "

        Public Sub New()


        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)
        End Sub

#End Region

#Region " Properties Management "

        <Browsable(False)>
        <SerializableProperty(False)>
        <Operational(False)>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                ' Overridden only to attach attributes that hide Name from the property browser,
                ' serialization and XML; the value is the base one.
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Enables/disables manual change whenever we react to an automatic property change.
        ''' </summary>
        Protected Property ManualChange As Boolean
            Get
                Return m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                m_ManualChange = value
            End Set
        End Property

#End Region

#Region " Property Management "

        Protected Overrides Sub InitializeProperties()

            ' Derived classes call this first and then add their own properties, as the resource
            ' variant does.
            MyBase.InitializeProperties()

        End Sub

        ''' <summary>
        ''' Initializes the datasource properties depending on the selected service operator.
        ''' </summary>
        Public Overridable Sub SetupDataSource()


        End Sub

#End Region


    End Class

End Namespace
