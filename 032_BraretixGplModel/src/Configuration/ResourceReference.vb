' A serializable component that points at a single resource by two values: the full name of the
' resource type and the displayed instance number. Two resolvers, both tied to the assigned
' ResourceManager, supply the candidate types and the candidate resources, and the predicate
' properties filter what each one offers. ResourceTypeIndex stores nothing of its own; it converts
' between the stored type name and a position in the resolved type list. OnPropertyChanged routes
' user edits to the type-name, instance and enabled handlers. UpdateResourceReferenceAttributes
' makes the type and instance properties read-only whenever the reference is not effectively
' enabled.
Imports Braretix.Gpl.Info.Platform
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration
    ''' <summary>
    ''' Resource reference class
    ''' </summary>
    <Serializable>
    <ObjectXmlWriter(GetType(ResourceReferenceXmlWriter))>
    Public Class ResourceReference
        Inherits Component

        ''' <summary>
        ''' Set only while OnPropertyChanged is dispatching, so that changes raised by the handlers
        ''' themselves are not dispatched a second time.
        ''' </summary>
        <NonSerialized>
        Private m_ManualChange As Boolean
        ''' <summary>
        ''' Neither resolver is serialized, so every constructor creates new ones and the
        ''' ResourceManager setter passes the manager on to both.
        ''' </summary>
        <NonSerialized>
        Private m_ResourceTypeResolver As ResourceTypeDynamicResolver
        <NonSerialized>
        Private m_ResourceResolver As ResourceDynamicResolver

        <NonSerialized>
        Private WithEvents m_ResourceManager As ResourceManager

        ''' <summary>
        ''' Not serialized automatically; GetObjectData and SetObjectData write and read it
        ''' explicitly under the key "UseEnabledProperty".
        ''' </summary>
        <NonSerialized>
        Private m_UseEnabledProperty As Boolean

        Protected Property ManualChange() As Boolean
            Get
                Return Me.m_ManualChange
            End Get
            Set(ByVal value As Boolean)
                Me.m_ManualChange = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden from XML, from serialization and from the property grid; it only exposes the base
        ''' Name.
        ''' </summary>
        <XmlVisible(False)>
        <SerializableProperty(False)>
        <ComponentModel.Browsable(False)>
        Public Overloads Overrides ReadOnly Property Name() As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Only matters when UseEnabledProperty is True; UpdateResourceReferenceAttributes replaces
        ''' its Operational attribute to follow that flag.
        ''' </summary>
        <Operational(False)>
        <XmlVisible(False)>
        <ComponentModel.DefaultValue(False)>
        Public Overridable ReadOnly Property Enabled() As GenericProperty(Of Boolean)
            Get
                Return Me.Properties("Enabled")
            End Get
        End Property

        ''' <summary>
        ''' Configure if the resource must be activated in order to be parameterized
        ''' </summary>
        Public Property UseEnabledProperty() As Boolean
            Get
                Return Me.m_UseEnabledProperty
            End Get
            Set(ByVal value As Boolean)
                ' Acts only on a real change; during deserialization the attribute update is
                ' postponed to OnDeserializationProcessCompleted, once all data has been restored.
                If (value <> Me.m_UseEnabledProperty) Then
                    Me.m_UseEnabledProperty = value
                    If Me.InDeserializationProcess = False Then
                        Me.UpdateResourceReferenceAttributes()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Get if the resource reference is activated or not 
        ''' </summary>
        Public ReadOnly Property EffectiveEnabled() As Boolean
            Get
                ' With UseEnabledProperty False the result is True whatever Enabled holds; with it
                ' True the result is Enabled.Value.
                Return Not Me.UseEnabledProperty OrElse Me.Enabled.Value
            End Get
        End Property

        ''' <summary>
        ''' Get or set the resource type index property
        ''' </summary>
        <SerializableProperty(False)>
        <ComponentModel.DisplayName("Resource type")>
        <CustomEnumProvider("OnGetProjectResourceTypes", False, True, True)>
        <Operational(True)>
        <XmlVisible(False)>
        Public Overridable ReadOnly Property ResourceTypeIndex() As CustomGenericProperty(Of Integer)
            Get
                ' Not serialized, because its value is computed from ResourceTypeName through
                ' GetResourceTypeIndex and SetResourceTypeIndex; only the name is persisted.
                Return Me.Properties("ResourceTypeIndex")
            End Get
        End Property

        ''' <summary>
        ''' Get or set the resource type name property
        ''' </summary>
        <ComponentModel.Browsable(False)>
        <Braretix.Shared.Serialization.XmlElementName("ResourceType")>
        <XmlRepresentationAttribute(XmlRepresentation.AsElement)>
        Public Overridable ReadOnly Property ResourceTypeName() As GenericProperty(Of String)
            Get
                ' Holds the full name of the resource type and is written as the XML element
                ' "ResourceType".
                Return Me.Properties("ResourceTypeName")
            End Get
        End Property

        ''' <summary>
        ''' Get or set the resource instance property
        ''' </summary>
        <ComponentModel.DisplayName("Resource instance")>
        <Braretix.Shared.Serialization.XmlElementName("ResourceNumber")>
        <Range(0, 4194303)>
        <CustomEnumProvider("OnGetProjectResourceInstances", False, True, True)>
        <Operational(True)>
        <XmlRepresentationAttribute(XmlRepresentation.AsElement)>
        Public Overridable ReadOnly Property ResourceInstance() As GenericProperty(Of Integer)
            Get
                ' Holds the resource's display index (GetIndexToDisplay), not its position in a
                ' list; GetResourceReference searches on this value.
                Return Me.Properties("ResourceInstance")
            End Get
        End Property

        ''' <summary>
        ''' Retrieve or set the associated resource manager
        ''' </summary>
        Public Property ResourceManager() As ResourceManager
            Get
                Return Me.m_ResourceManager
            End Get
            Set(ByVal value As ResourceManager)
                ' Compares by reference, so assigning the same manager again changes nothing. The
                ' new manager is passed to both resolvers before the attribute update runs, and
                ' the type resolver marks itself dirty when its manager changes.
                Dim previousManager As ResourceManager = Me.m_ResourceManager
                If previousManager IsNot value Then
                    Me.m_ResourceManager = value

                    Me.m_ResourceTypeResolver.ResourceManager = value
                    Me.m_ResourceResolver.ResourceManager = value

                    Me.OnResourceManagerChanged(previousManager, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Passed straight through to the type resolver, which rebuilds its type list on the next
        ''' read after the delegate changes.
        ''' </summary>
        Public Property ResourceTypePredicate() As Func(Of ResourceUsageInfo, Boolean)
            Get
                Return Me.m_ResourceTypeResolver.Predicate
            End Get
            Set(ByVal value As Func(Of ResourceUsageInfo, Boolean))
                Me.m_ResourceTypeResolver.Predicate = value
            End Set
        End Property

        ''' <summary>
        ''' Passed straight through to the resource resolver, like ResourceFilterPredicate below.
        ''' </summary>
        Public Property ResourcePredicate() As Func(Of ResourceUsageInfo, Boolean)
            Get
                Return Me.m_ResourceResolver.Predicate
            End Get
            Set(ByVal value As Func(Of ResourceUsageInfo, Boolean))
                Me.m_ResourceResolver.Predicate = value
            End Set
        End Property

        Public Property ResourceFilterPredicate() As Func(Of ResourceUsageInfo, Boolean)
            Get
                Return Me.m_ResourceResolver.FilterPredicate
            End Get
            Set(ByVal value As Func(Of ResourceUsageInfo, Boolean))
                Me.m_ResourceResolver.FilterPredicate = value
            End Set
        End Property

        Public Sub New()
            Me.New(False)
        End Sub

        ''' <summary>
        ''' Resolvers start without a manager, so the type and instance lists stay empty until
        ''' ResourceManager is assigned.
        ''' </summary>
        Public Sub New(useEnabledProperty As Boolean)
            Me.m_UseEnabledProperty = useEnabledProperty
            Me.m_ResourceTypeResolver = New ResourceTypeDynamicResolver()
            Me.m_ResourceResolver = New ResourceDynamicResolver()
        End Sub

        ''' <summary>
        ''' The UseEnabledProperty flag is restored later, in SetObjectData, rather than here; only
        ''' the unserialized resolvers have to be created.
        ''' </summary>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
            Me.m_ResourceTypeResolver = New ResourceTypeDynamicResolver()
            Me.m_ResourceResolver = New ResourceDynamicResolver()
        End Sub

        ''' <summary>
        ''' Runs the attribute update once, after every value is restored, because
        ''' UseEnabledProperty skips it while deserialization is in progress.
        ''' </summary>
        Protected Overrides Sub OnDeserializationProcessCompleted(context As DeserializationStreamingContext)
            MyBase.OnDeserializationProcessCompleted(context)
            Me.UpdateResourceReferenceAttributes()
        End Sub

        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
            info.AddValue("UseEnabledProperty", Me.m_UseEnabledProperty)
        End Sub

        Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)
            ' When the key is absent the flag falls back to False, so such data loads as a
            ' reference that ignores Enabled.
            SerializationTools.TryGetElementInSerializationInfo(info, "UseEnabledProperty", Me.m_UseEnabledProperty, False)
        End Sub

        ''' <summary>
        ''' Clear the resource reference
        ''' </summary>
        Public Overridable Sub Clear()
            ' Resets the reference to disabled, no resource type and instance 0.
            Me.Enabled.FastSetValue(False)
            Me.ResourceTypeName.FastSetValue(String.Empty)
            Me.ResourceInstance.FastSetValue(0)
        End Sub

        Public Overrides Function Clone() As Component
            ' Activator passes UseEnabledProperty as the constructor argument, so every derived
            ' type needs a public constructor that takes a Boolean; without one, CreateInstance
            ' throws MissingMethodException.
            Dim newComponent As Component = CType(Activator.CreateInstance(Me.GetType(),
                                                                           Me.UseEnabledProperty),
                                                  Component)
            Me.CopyTo(newComponent)
            Return newComponent
        End Function

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.AddProperty(New GenericProperty(Of Boolean)(Me, "Enabled"))
            ' ResourceTypeIndex is backed by getter and setter delegates, so reading it always
            ' reflects the current ResourceTypeName and the resolver's current type list.
            Me.AddProperty(New CustomGenericProperty(Of Integer)(Me, "ResourceTypeIndex", AddressOf Me.GetResourceTypeIndex, AddressOf Me.SetResourceTypeIndex))
            Me.AddProperty(New GenericProperty(Of String)(Me, "ResourceTypeName", String.Empty))
            Me.AddProperty(New GenericProperty(Of Integer)(Me, "ResourceInstance"))
        End Sub

        Protected Sub OnResourceManagerChanged(ByVal oldManager As ResourceManager, ByVal newManager As ResourceManager)
            Me.UpdateResourceReferenceAttributes()
        End Sub

        ''' <summary>
        ''' Skips the change while a handler is already running, when the root event reports no
        ''' actual value change, or during deserialization.
        ''' </summary>
        Protected Function ShouldHandleChange(e As PropertyValueChangedEventArgs) As Boolean
            If (Me.m_ManualChange OrElse
                     Not e.RootEvent.ValueChanged OrElse
                     Me.InDeserializationProcess) Then
                Return False
            End If
            Return True
        End Function

        Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyValueChangedEventArgs)
            If (Me.ShouldHandleChange(e) = True) Then
                ' The flag is cleared in Finally, so a handler that throws does not leave every
                ' later change ignored.
                Me.ManualChange = True
                Try
                    ' Dispatches on reference identity of the changed property; any other property
                    ' goes only to the base call below.
                    Select Case True
                        Case e.Property Is Me.ResourceTypeName
                            Me.OnResourceTypeNameChanged(e)
                        Case e.Property Is Me.ResourceInstance
                            Me.OnResourceInstanceChanged(e)
                        Case e.Property Is Me.Enabled
                            Me.OnEnabledChanged(e)
                    End Select
                Finally
                    Me.ManualChange = False
                End Try
            End If

            ' The base class is notified on every path, whether or not the change was handled
            ' here.
            MyBase.OnPropertyChanged(e)
        End Sub

        Protected Overridable Sub OnResourceTypeNameChanged(e As PropertyValueChangedEventArgs)
            ' The valid instances depend on the type, so the resource list is invalidated and a
            ' change is signalled for ResourceInstance. ManualChange is still True here, so this
            ' signal is not dispatched again by OnPropertyChanged.
            Me.m_ResourceResolver.SetDirty()
            Me.ResourceInstance.NotifyValueChanged(Me.ResourceInstance, Nothing)
        End Sub

        ''' <summary>
        ''' Empty hook for derived classes; it runs only for changes that pass ShouldHandleChange.
        ''' </summary>
        Protected Overridable Sub OnResourceInstanceChanged(e As PropertyValueChangedEventArgs)
        End Sub

        Private Sub OnEnabledChanged(e As PropertyValueChangedEventArgs)
            Me.UpdateResourceReferenceAttributes()
        End Sub

        Private Function GetResourceTypeIndex() As Integer
            ' Returns -1 when the name matches no resolved type, for example an empty name or no
            ' manager yet. Example: with resolved types [A, B] and the name equal to B.FullName,
            ' the result is 1.
            Dim resourceType As System.Type = Me.GetResourceType(Me.ResourceTypeName.Value)
            If (resourceType Is Nothing) Then
                Return -1
            End If

            Return Me.m_ResourceTypeResolver.ResourceTypes.IndexOf(resourceType)
        End Function

        Private Sub SetResourceTypeIndex(value As Integer)
            ' A negative index, such as the -1 from GetResourceTypeIndex, is ignored. An index at
            ' or beyond Count throws from the List indexer.
            If (value < 0) Then
                Return
            End If

            Dim resourceType As Type = Me.m_ResourceTypeResolver.ResourceTypes(value)
            ' Assigning Value goes through the normal change path, so OnResourceTypeNameChanged
            ' invalidates the resource list.
            Me.ResourceTypeName.Value = resourceType.FullName
        End Sub

        ''' <summary>
        ''' Retrieves the type of a resource from its full name
        ''' </summary>
        ''' <param name="typeName">Full name of the resource type</param>
        ''' <returns>Resource type, nothing if type does not exists</returns>
        Public Function GetResourceType(typeName As String) As Type
            ' Linear search on the full name over the resolved types; returns the first match, or
            ' Nothing when none matches.
            Return (From rt In Me.m_ResourceTypeResolver.ResourceTypes
                    Where rt.FullName = typeName).FirstOrDefault
        End Function

        Public Function GetResourceTypeDeviceName(resourceType As System.Type) As String
            ' Internal variable resources get a fixed name; every other type needs ResourceManager
            ' and its Project to be set.
            If (GetType(InternalVariableResource).IsAssignableFrom(resourceType)) Then
                Return "InternalValue"
            Else
                Return AdvancedConfigurableResource.GetResourceTypeDeviceResourceName(resourceType, Me.ResourceManager.Project.DevicePlatform)
            End If
        End Function

        Protected Function OnGetProjectResourceTypes(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim values As New List(Of PropertyEnumMember)
            For i As Integer = 0 To Me.m_ResourceTypeResolver.ResourceTypes.Count - 1
                ' Each enum value is the position in the resolved type list, stored as a Double,
                ' to match ResourceTypeIndex. Sorting by display name below keeps those values, so
                ' a selection still maps back to the right type.
                values.Add(New PropertyEnumMember(CDbl(i), ResourceManager.GetResourceDisplayName(Me.m_ResourceTypeResolver.ResourceTypes(i))))
            Next i

            Dim attr As CustomEnumProviderAttribute = prop.GetAttribute(Of CustomEnumProviderAttribute)()
            If (attr?.SortMembers).GetValueOrDefault(False) Then
                values = values.OrderBy(Function(member) member.Name).ToList()
            End If

            Return values
        End Function

        Protected Function OnGetProjectResourceInstances(prop As ObjectProperty) As List(Of PropertyEnumMember)
            Dim values As New List(Of PropertyEnumMember)
            For Each resource As ResourceUsageInfo In Me.m_ResourceResolver.Resources
                ' Each enum value is the resource's display index, matching what ResourceInstance
                ' stores, and the label is the resource name.
                values.Add(New PropertyEnumMember(CDbl(resource.GetIndexToDisplay()), resource.Name))
            Next resource

            Dim attr As CustomEnumProviderAttribute = prop.GetAttribute(Of CustomEnumProviderAttribute)()
            If (attr?.SortMembers).GetValueOrDefault(False) Then
                values = values.OrderBy(Function(member) member.Name).ToList()
            End If

            Return values
        End Function

        ''' <summary>
        ''' Determine if this resource reference can be assigned to this resource
        ''' </summary>
        ''' <param name="resource">Resource to evaluate for compatibility</param>
        ''' <returns>True if resource is compatible, False otherwise</returns>
        Public Overridable Function IsResourceReferenceCompatible(resource As ResourceUsageInfo) As Boolean
            ' Reads the attribute from the resource's runtime type, inherited ones included; a
            ' type without it is treated as incompatible.
            Dim attribute As Configuration.Common.PresentValueCompatibleAttribute = DirectCast(resource.GetType().GetCustomAttributes(GetType(Configuration.Common.PresentValueCompatibleAttribute), True).FirstOrDefault(), Configuration.Common.PresentValueCompatibleAttribute)
            If (attribute IsNot Nothing) Then
                Return attribute.IsCompatible
            End If

            Return False
        End Function


        ''' <summary>
        ''' Determines if this resource reference can be assigned to the specified resource.
        ''' </summary>
        ''' <param name="resource">Resource to evaluate for compatibility</param>
        ''' <returns>true if the resource is compatible; otherwise, false</returns>
        Public Overridable Function IsResourceReferenceConfigurationCompatible(resource As ResourceUsageInfo) As Boolean
            ' Accepts every resource; SetResourceReference calls it before
            ' IsResourceReferenceCompatible.
            Return True
        End Function

        ''' <summary>
        ''' Update the resource reference attributes
        ''' </summary>
        Protected Overridable Sub UpdateResourceReferenceAttributes()
            ' Enabled is operational only when UseEnabledProperty is True; the type and instance
            ' properties become read-only whenever EffectiveEnabled is False.
            Me.Enabled.AddAttribute(New OperationalAttribute(Me.UseEnabledProperty))
            Me.ResourceTypeIndex.AddAttribute(New OperationalAttribute(Me.EffectiveEnabled, PropertyOperationState.ReadOnly))
            Me.ResourceInstance.AddAttribute(New OperationalAttribute(Me.EffectiveEnabled, PropertyOperationState.ReadOnly))
        End Sub

        Public Overrides Sub CopyPropertyTo(ByVal source As ObjectProperty, ByVal target As ObjectProperty)
            ' Copying the computed index is replaced by copying the type name, because an index
            ' only means something within the target's own resolved type list.
            If (source Is Me.ResourceTypeIndex AndAlso TypeOf target.Owner Is ResourceReference) Then
                Me.ResourceTypeName.CopyTo(DirectCast(target.Owner, ResourceReference).ResourceTypeName)
            Else
                MyBase.CopyPropertyTo(source, target)
            End If
        End Sub

        Public Overrides Sub ValidateProperties()
            ' Validation runs only when the reference is effectively enabled, outside a copy, and
            ' with a manager assigned.
            If (Me.EffectiveEnabled AndAlso Not Me.InCopy AndAlso Me.ResourceManager IsNot Nothing) Then
                MyBase.ValidateProperties()
            End If
        End Sub

        ''' <summary>
        ''' Get the resource reference resource
        ''' </summary>
        ''' <returns>Usage info of the resource reference</returns>
        Public Function GetResourceReference() As ResourceUsageInfo
            ' Matches each candidate's display index against ResourceInstance and returns the
            ' first hit; returns Nothing if no resource matches or the resolver has no resources.
            Return Me.m_ResourceResolver.Resources.Where(Function(res) res.GetIndexToDisplay() = Me.ResourceInstance.Value).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Set the resource reference resource
        ''' </summary>
        ''' <param name="res">Resource to bind to the resource reference</param>
        Public Sub SetResourceReference(res As ResourceUsageInfo)
            ' Checks run in a fixed order: null first, then configuration compatibility, then type
            ' compatibility. Each failure throws a plain Exception before anything is modified.
            If (res Is Nothing) Then
                Throw New Exception(String.Format("A null resource instance is not compatible with resource reference"))
            End If

            If (IsResourceReferenceConfigurationCompatible(res) = False) Then
                Throw New Exception(String.Format("The resource configuration '{0}' is not compatible with resource reference", res.Name))
            End If

            If (Not IsResourceReferenceCompatible(res)) Then
                Throw New Exception(String.Format("The resource '{0}' is not compatible with resource reference.", res.Name))
            End If

            ' The type name is written only when it differs, which avoids a change event that
            ' would needlessly invalidate the resource list.
            If (Me.ResourceTypeName.Value.Equals(res.GetType().FullName) = False) Then
                Me.ResourceTypeName.Value = res.GetType().FullName
            End If

            Me.ResourceInstance.FastSetValue(res.GetIndexToDisplay())
        End Sub

    End Class
End Namespace
