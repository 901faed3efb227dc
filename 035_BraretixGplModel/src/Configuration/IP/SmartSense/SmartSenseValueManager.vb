Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Resources
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports System.Runtime.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' The SmartSenseValueManager is the facade entry point for all Smart Sense actions related
    ''' to values. When a developer wants to create new values, modify them or dispose of them, they
    ''' invoke functions on this element. The SmartSenseValueManager is actually the object composing
    ''' a Project that holds all information related to SmartSense values.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class SmartSenseValueManager
        Inherits SerializableObject
        Implements IResourceManagerProvider
        Implements ICancellableState

#Region " Constants "

        '
        ' Index table for */SmartSense values
        '

        ''' <summary>
        ''' First static internal value index.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const StaticInternalValueMinimumIndex As Integer = 0

        ''' <summary>
        ''' Last static internal value index.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const StaticInternalValueMaximumIndex As Integer = StaticInternalValueMinimumIndex + 9

        ''' <summary>
        ''' First static custom system value index.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const StaticSystemValueMinimumIndex As Integer = 50

        ''' <summary>
        ''' Last Static Custom system value index.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const StaticSystemValueMaximumIndex As Integer = StaticSystemValueMinimumIndex + 49

        ''' <summary>
        ''' First dynamic value index.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const DynamicValueMinimumIndex As Integer = 100

        ''' <summary>
        ''' Last dynamic value index.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const DynamicValueMaximumIndex As Integer = 4096

        ''' <summary>
        ''' Maximum number of static internal values.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const MaximumNumberOfStaticInternalValues As Integer = 10

        ''' <summary>
        ''' Maximum number of static system values.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const MaximumNumberOfStaticSystemValues As Integer = 50

        ''' <summary>
        ''' Maximum number of dynamic values.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const MaximumNumberOfDynamicValues As Integer = DynamicValueMaximumIndex - DynamicValueMinimumIndex + 1

#End Region

#Region " Attributes "

        <Braretix.Shared.Serialization.XmlElementName("SmartSenseCommonResource")> Private m_CommonResource As SmartSenseCommonResource
        <NonSerialized> Private m_DataSourceResourceTypeManager As New SmartSenseDataSourceResourceTypeManager
        ''' <summary>
        ''' The allocation cursor is persisted, so allocation resumes after a reload where it left
        ''' off.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("NextValueIndex")> Private m_NextValueIndex As Integer
        <Braretix.Shared.Serialization.XmlElementName("SmartSenseValues")> Private m_Values As ObjectPropertyContainerCollection(Of SmartSenseValue)
        ''' <summary>
        ''' Guards only GetNextAvailableValueIndex.
        ''' </summary>
        <NonSerialized> Private m_IndexSyncLock As New Object
        ''' <summary>
        ''' The factory is built with this manager.
        ''' </summary>
        <NonSerialized> Private m_Factory As New SmartSenseValueFactory(Me)

        ''' <summary>
        ''' The snapshot is not persisted. It is rebuilt by BackupValues after construction,
        ''' deserialization, Save and Cancel.
        ''' </summary>
        <NonSerialized> Private m_OldValueItems As List(Of SmartSenseValue)

#End Region

#Region " Properties "

        ''' <summary>
        ''' The device platform in use to generate equipment file (only, for now).
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property DevicePlatform As Platform
            Get
                ' Returns Nothing when no project is reachable through the resource manager.
                Return If(Project Is Nothing, Nothing, Project.DevicePlatform)
            End Get
        End Property

        Public ReadOnly Property Project As Project
            Get
                ' Returns Nothing when any link in CommonResource, ResourceManager or Project is
                ' missing.
                Return If(ResourceManager Is Nothing, Nothing, ResourceManager.Project)
            End Get
        End Property

        ''' <summary>
        ''' The resource manager of the SmartSense system.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ResourceManager As ResourceManager Implements IResourceManagerProvider.ResourceManager
            Get
                Return If(CommonResource Is Nothing, Nothing, CommonResource.ResourceManager)
            End Get
        End Property

        Public ReadOnly Property CommonResource As SmartSenseCommonResource
            Get
                Return m_CommonResource
            End Get
        End Property

        Public ReadOnly Property DataSourceResourceTypeManager As SmartSenseDataSourceResourceTypeManager
            Get
                Return m_DataSourceResourceTypeManager
            End Get
        End Property

        ''' <summary>
        ''' All values currently living in the manager.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Values As ObjectPropertyContainerCollection(Of SmartSenseValue)
            Get
                Return m_Values
            End Get
        End Property

        ''' <summary>
        ''' The factory used by the manager to create value objects.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Factory As SmartSenseValueFactory
            Get
                Return m_Factory
            End Get
        End Property

#End Region

#Region " Events "

        ''' <summary>
        ''' Raised when any value is added to the manager.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ValueAdded(ByVal sender As Object, ByVal e As SmartSenseValueEventArgs)

        ''' <summary>
        ''' Raised when any value in the manager has one of its property values changed.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ValuePropertyChanged(ByVal sender As Object, ByVal e As SmartSenseValuePropertyChangedEventArgs)

        ''' <summary>
        ''' Raised when any value in the manager manager is removed.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ValueRemoved(ByVal sender As Object, ByVal e As SmartSenseValueEventArgs)

        ''' <summary>
        ''' Raised when a new element starts using a given value.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ValueUserAdded(ByVal sender As Object, ByVal e As SmartSenseValueUserAddedEventArgs)

        ''' <summary>
        ''' Raised when an element notifies it doesn't use a value anymore.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ValueUserRemoved(ByVal sender As Object, ByVal e As SmartSenseValueUserRemovedEventArgs)

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Initializes a new instance of the SmartSenseValuesManager class.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(commonResource As SmartSenseCommonResource)
            ' The cursor starts at the bottom of the dynamic range, so the first allocated index
            ' is 100.
            m_NextValueIndex = DynamicValueMinimumIndex

            ' This must be set before DevicePlatform is read below, because DevicePlatform is
            ' resolved through CommonResource, then ResourceManager, then Project. With no common
            ' resource, Nothing is passed as the platform.
            m_CommonResource = commonResource

            ' Refresh information depending on current project platform.
            m_DataSourceResourceTypeManager.RefreshDataSourceResourceTypesInformation(Me.DevicePlatform)

            ' Register platform changed event.
            If Project IsNot Nothing Then
                AddHandler Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged
            End If

            ' The collection must exist before BackupValues runs, since the backup enumerates it.
            m_Values = New ObjectPropertyContainerCollection(Of SmartSenseValue)
            m_Values.SetOwner(Me)
            m_Values.EnsureNamesUnique = True
            AddHandler m_Values.Inserting, AddressOf OnSmartSenseValueAdding
            AddHandler m_Values.Inserted, AddressOf OnSmartSenseValueAdded
            AddHandler m_Values.ItemPropertyChanged, AddressOf OnSmartSenseValueItemPropertyChanged
            AddHandler m_Values.Removed, AddressOf OnSmartSenseValueRemoved

            ' Backup original values.
            BackupValues()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the SmartSenseValuesManager class.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' Register for a deserialization process completion callback target.
            Dim deserializeContext As DeserializationStreamingContext
            ' The deserialization context may not arrive through the streaming context, so the
            ' injection monitor is tried as a fallback. With neither available, no completion
            ' callback is registered.
            deserializeContext = TryCast(context.Context, DeserializationStreamingContext)
            If deserializeContext Is Nothing Then
                DeserializationStreamingContextInjectionMonitor.TryGetDeserializationStreamingContext(deserializeContext)
            End If
            If deserializeContext IsNot Nothing Then
                deserializeContext.RegisterDeserializationProcessCompletedCallback(AddressOf OnDeserializationProcessCompleted)
            End If
        End Sub

        ''' <summary>
        ''' Raised when the configuration deserialization process completed.
        ''' </summary>
        ''' <param name="context">The current deserialization stream context.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            ' Backup original values.
            BackupValues()
        End Sub

        ''' <summary>
        ''' Called when the project notifies a device platform change.
        ''' </summary>
        Private Sub OnProjectDevicePlatformChanged(sender As Object, e As System.EventArgs)
            ' Refresh information depending on current project platform.
            DataSourceResourceTypeManager.RefreshDataSourceResourceTypesInformation(Me.DevicePlatform)

            ' Need to refresh all values.
            For Each valueItem In Values
                valueItem.ChangeDevicePlatform(Me.DevicePlatform)
            Next
        End Sub

#End Region

#Region " Event Broadcasting "

        ''' <summary>
        ''' Called when a value is added to the manager.
        ''' </summary>
        ''' <param name="e">Information regarding the value being added.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnValueAdded(e As SmartSenseValueEventArgs)
            ' Notify project changed.
            If Project IsNot Nothing AndAlso Not Project.ChangingDevicePlatform Then
                Project.NotifyProjectChanged()
            End If

            RaiseEvent ValueAdded(Me, e)
        End Sub

        ''' <summary>
        ''' Called when a value has one of its property value changed.
        ''' </summary>
        ''' <param name="e">Information regarding the value that was modified.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnValueChanged(e As SmartSenseValuePropertyChangedEventArgs)
            ' Unlike add and remove, a property change does not call NotifyProjectChanged here.
            RaiseEvent ValuePropertyChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Called when a value is removed from the manager.
        ''' </summary>
        ''' <param name="e">Information regarding the value that was removed.</param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnValueRemoved(e As SmartSenseValueEventArgs)
            ' Notify project changed.
            If Project IsNot Nothing AndAlso Not Project.ChangingDevicePlatform Then
                Project.NotifyProjectChanged()
            End If

            RaiseEvent ValueRemoved(Me, e)
        End Sub

#End Region

#Region " Serialization "

        Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)
        End Sub

        Protected Overrides Sub SetObjectData(info As SerializationInfo)
            MyBase.SetObjectData(info)

            ' Register platform changed event.
            If Project IsNot Nothing Then
                AddHandler Project.DevicePlatformChanged, AddressOf OnProjectDevicePlatformChanged
            End If

            ' Stored data may lack the values element, so an empty collection is created in that
            ' case.
            If m_Values Is Nothing Then
                m_Values = New ObjectPropertyContainerCollection(Of SmartSenseValue)
            End If
            ' This path does not run the public constructor, so the owner, name uniqueness and
            ' collection handlers are set up again here.
            m_Values.SetOwner(Me)
            m_Values.EnsureNamesUnique = True
            AddHandler m_Values.Inserting, AddressOf OnSmartSenseValueAdding
            AddHandler m_Values.Inserted, AddressOf OnSmartSenseValueAdded
            AddHandler m_Values.ItemPropertyChanged, AddressOf OnSmartSenseValueItemPropertyChanged
            AddHandler m_Values.Removed, AddressOf OnSmartSenseValueRemoved
        End Sub

#End Region

#Region " Event Handling "

#Region " Values Collection Monitoring "

        ''' <summary>
        ''' Raised when a new value is added to the manager.
        ''' </summary>
        ''' <param name="sender">Event sender.</param>
        ''' <param name="e">Event parameters.</param>
        ''' <remarks></remarks>
        Private Sub OnSmartSenseValueAdding(ByVal sender As Object, e As CancelPowerListEventArgs(Of SmartSenseValue))
            ' The range check runs before insertion. Dynamic values must sit in 100..4096, and
            ' static ones in 0..StaticSystemValueMaximumIndex (99). An out-of-range index throws
            ' IndexOutOfRangeException from the Inserting handler.
            If e.Element.IsDynamic Then
                If e.Element.Index < DynamicValueMinimumIndex OrElse e.Element.Index > DynamicValueMaximumIndex Then
                    Throw New IndexOutOfRangeException(String.Format("Value index of {0} is out of Dynamic range.", e.Element.Index))
                End If
            Else
                If e.Element.Index < 0 OrElse e.Element.Index > StaticSystemValueMaximumIndex Then
                    Throw New IndexOutOfRangeException(String.Format("Value index of {0} is out of Static range.", e.Element.Index))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Raised when a new value is added to the manager.
        ''' </summary>
        ''' <param name="sender">Event sender.</param>
        ''' <param name="e">Event parameters.</param>
        ''' <remarks></remarks>
        Private Sub OnSmartSenseValueAdded(ByVal sender As Object, e As PowerListEventArgs(Of SmartSenseValue))
            ' The manager link is set before ValueAdded is raised, so subscribers receive a value
            ' already attached to this manager.
            e.Element.SetValueManager(Me, True)
            OnValueAdded(New SmartSenseValueEventArgs(e.Element))
        End Sub

        ''' <summary>
        ''' Raised when a value has one of its properties changed.
        ''' </summary>
        ''' <param name="sender">Event sender.</param>
        ''' <param name="e">Event parameters.</param>
        ''' <remarks></remarks>
        Private Sub OnSmartSenseValueItemPropertyChanged(ByVal sender As Object, ByVal e As ItemPropertyValueChangedEventArgs)
            ' The changed item is fetched by its position in the collection. A missing item is
            ' ignored and no event is raised.
            Dim value As SmartSenseValue = CType(Values.Item(e.ItemIndex), SmartSenseValue)
            If value Is Nothing Then
                Return
            End If

            ' Notify value manager user of response
            OnValueChanged(New SmartSenseValuePropertyChangedEventArgs(value, e.Property, e, e.OldValue, e.NewValue))
        End Sub

        ''' <summary>
        ''' Raised when a value is removed from the manager.
        ''' </summary>
        ''' <param name="sender">Event sender.</param>
        ''' <param name="e">Event parameters.</param>
        ''' <remarks></remarks>
        Private Sub OnSmartSenseValueRemoved(ByVal sender As Object, e As PowerListEventArgs(Of SmartSenseValue))
            ' The ValueRemoved event is raised while the value still points to this manager. Its
            ' manager link is cleared only after subscribers have seen it, and its users are
            ' released last.
            OnValueRemoved(New SmartSenseValueEventArgs(e.Element))
            e.Element.SetValueManager(Nothing, False)
            ReleaseValue(e.Element.Index)
        End Sub

#End Region

#End Region

#Region " Value Retrieval "

        ''' <summary>
        ''' Returns the next available value index.
        ''' </summary>
        ''' <returns></returns>
        ''' <exception cref="NoMoreSmartSenseValueAvailableException">
        ''' When no more value index are available.
        ''' </exception>
        ''' <remarks></remarks>
        Public Function GetNextAvailableValueIndex() As Integer
            ' The lock serialises the free-index search and the cursor update. The index is not
            ' reserved until a value carrying it is added to Values, so callers should add the
            ' value before asking for another index.
            SyncLock m_IndexSyncLock
                ' Attempt to find an index from last used.
                Dim valueIndex As Integer
                ' Search for a free index starting at the cursor left by the previous call, rather
                ' than at the bottom of the range, so recently released indices are not handed out
                ' again at once. The bound runs past DynamicValueMaximumIndex, so any result above
                ' it is treated as "nothing free up here" just below.
                For valueIndex = m_NextValueIndex To DynamicValueMaximumIndex + 1
                    If Not ValueExists(valueIndex) Then
                        Exit For
                    End If
                Next

                ' If not, from first value.
                If valueIndex > DynamicValueMaximumIndex Then
                    For valueIndex = DynamicValueMinimumIndex To m_NextValueIndex - 1
                        If Not ValueExists(valueIndex) Then
                            Exit For
                        End If
                    Next
                    If valueIndex = m_NextValueIndex Then
                        Throw New NoMoreSmartSenseValueAvailableException(String.Format("No more value available. Maximum is {0}.", MaximumNumberOfDynamicValues))
                    End If
                End If

                ' Return next index and increment for next call.
                If valueIndex = DynamicValueMaximumIndex Then
                    m_NextValueIndex = DynamicValueMinimumIndex
                Else
                    m_NextValueIndex = valueIndex + 1
                End If

                Return valueIndex
            End SyncLock
        End Function

        ''' <summary>
        ''' Returns all values of a given type that are visible to the end-user, and sorts them
        ''' in ascending order.
        ''' </summary>
        ''' <typeparam name="T">The type of values to retrieve - data source filtering only.</typeparam>
        ''' <returns>A list of values matching the type specified.</returns>
        ''' <remarks></remarks>
        Public Function GetValues(Of T)() As List(Of T)
            Return Me.GetValues(Of T)(False)
        End Function

        ''' <summary>
        ''' Returns all values of a given type, and sorts them
        ''' in ascending order.
        ''' </summary>
        ''' <typeparam name="T">The type of values to retrieve - data source filtering only.</typeparam>
        ''' <param name="includeValuesInvisibleToUser">This indicates if values invisible to user should be returned.</param>
        ''' <returns>A list of values matching the type specified.</returns>
        ''' <remarks></remarks>
        Public Function GetValues(Of T)(includeValuesInvisibleToUser As Boolean) As List(Of T)
            ' Retrieve all values matching the type specified.
            Dim result As New List(Of T)

            For Each valueItem In Values
                If TypeOf valueItem Is T Then
                    ' T is unconstrained, so the cast goes through Object.
                    result.Add(CType(CObj(valueItem), T))
                End If
            Next

            ' Results are sorted by name with Comparer.Default, which compares strings by the
            ' current culture. Sorting a new list leaves the order of Values unchanged.
            result.Sort(AddressOf OnSortValuesByName)
            Return result
        End Function

        ''' <summary>
        ''' Returns all values of a given type that are visible to the end-user, and sorts them
        ''' in ascending order.
        ''' </summary>
        ''' <param name="type">The type of value to retrieve.</param>
        ''' <returns>A list of values matching the type specified.</returns>
        ''' <remarks></remarks>
        Public Function GetValues(ByVal type As Type) As List(Of SmartSenseValue)
            Return Me.GetValues(type, False)
        End Function

        ''' <summary>
        ''' Returns all values of a given type, and sorts them
        ''' in ascending order.
        ''' </summary>
        ''' <param name="type">The type of value to retrieve.</param>
        ''' <param name="includeValuesInvisibleToUser">This indicates if values invisible to user should be returned.</param>
        ''' <returns>A list of values matching the type specified.</returns>
        ''' <remarks></remarks>
        Public Function GetValues(ByVal type As Type, includeValuesInvisibleToUser As Boolean) As List(Of SmartSenseValue)
            ' Retrieve all values matching the type specified.
            Dim result As New List(Of SmartSenseValue)

            For Each valueItem In Values
                If type.IsInstanceOfType(valueItem) Then
                    result.Add(valueItem)
                End If
            Next

            result.Sort(AddressOf OnSortValuesByName)
            Return result
        End Function

        ''' <summary>
        ''' Returns all values of a given type that are visible to the end-user, and sorts them
        ''' in ascending order.
        ''' </summary>
        ''' <param name="valueType">The type of value to retrieve.</param>
        ''' <returns>A list of values matching the type specified.</returns>
        ''' <remarks></remarks>
        Public Function GetValues(ByVal valueType As SmartSenseValueType) As List(Of SmartSenseValue)
            Return Me.GetValues(valueType, False)
        End Function

        ''' <summary>
        ''' Returns all values of a given type, and sorts them
        ''' in ascending order.
        ''' </summary>
        ''' <param name="valueType">The type of value to retrieve.</param>
        ''' <param name="includeValuesInvisibleToUser">This indicates if values invisible to user should be returned.</param>
        ''' <returns>A list of values matching the type specified.</returns>
        ''' <remarks></remarks>
        Public Function GetValues(ByVal valueType As SmartSenseValueType, includeValuesInvisibleToUser As Boolean) As List(Of SmartSenseValue)
            ' Retrieve all values matching the type specified.
            Dim result As New List(Of SmartSenseValue)
            For Each valueItem In Values
                If valueItem.Type = valueType Then
                    result.Add(valueItem)
                End If
            Next

            result.Sort(AddressOf OnSortValuesByName)
            Return result
        End Function

        ''' <summary>
        ''' Returns all values of a given data source type that are visible to the end-user, and sorts them
        ''' in ascending order.
        ''' </summary>
        ''' <param name="dataSourceType">The data source type - filtering data source type only.</param>
        ''' <returns>A list of values matching the data source type criteria.</returns>
        ''' <remarks></remarks>
        Public Function GetValues(dataSourceType As SmartSenseValueDataSourceType) As List(Of SmartSenseValue)
            Return Me.GetValues(dataSourceType, False)
        End Function

        ''' <summary>
        ''' Returns all values of a given data source type, and sorts them
        ''' in ascending order.
        ''' </summary>
        ''' <param name="dataSourceType">The data source type - filtering data source type only.</param>
        ''' <param name="includeValuesInvisibleToUser">This indicates if values invisible to user should be returned.</param>
        ''' <returns>A list of values matching the data source type criteria.</returns>
        ''' <remarks></remarks>
        Public Function GetValues(dataSourceType As SmartSenseValueDataSourceType, includeValuesInvisibleToUser As Boolean) As List(Of SmartSenseValue)
            ' Retrieve all values matching the type specified.
            Dim result As New List(Of SmartSenseValue)
            For Each valueItem In Values
                If valueItem.DataSourceType.Value = dataSourceType Then
                    result.Add(valueItem)
                End If
            Next

            result.Sort(AddressOf OnSortValuesByName)
            Return result
        End Function

        ''' <summary>
        ''' Sorts values by value index.
        ''' </summary>
        ''' <param name="value1"></param>
        ''' <param name="value2"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function OnSortValuesByIndex(value1 As Object, value2 As Object) As Integer
            ' Comparer.Default on the Integer indices gives ascending index order.
            Return Comparer.Default.Compare(CType(value1, SmartSenseValue).Index, CType(value2, SmartSenseValue).Index)
        End Function

        ''' <summary>
        ''' Sorts values by value name.
        ''' </summary>
        ''' <param name="value1"></param>
        ''' <param name="value2"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function OnSortValuesByName(value1 As Object, value2 As Object) As Integer
            Return Comparer.Default.Compare(CType(value1, SmartSenseValue).Name.Value, CType(value2, SmartSenseValue).Name.Value)
        End Function

        ''' <summary>
        ''' Returns the list of internal values that are belonging to SmartSense node.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetInternalValues() As List(Of SmartSenseValue)
            Dim result As New List(Of SmartSenseValue)
            ' Each enum member's numeric value is used as a value index through GetValue(Integer).
            ' Members with no matching value are skipped, so the result may be shorter than the
            ' enum.
            For Each internalvalue As SmartSenseInternalValues In [Enum].GetValues(GetType(SmartSenseInternalValues)).Cast(Of SmartSenseInternalValues)()
                Dim value As SmartSenseValue = GetValue(internalvalue)
                If value IsNot Nothing Then
                    result.Add(value)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Returns a unique name for the given value name.
        ''' </summary>
        ''' <param name="name">The value name for which a unique name must be built.</param>
        ''' <returns>The unique name.</returns>
        ''' <remarks></remarks>
        Public Function GetUniqueValueName(ByVal name As String) As String
            ' A null or empty name falls back to "New Value" before being made unique.
            If String.IsNullOrEmpty(name) Then
                name = "New Value"
            End If

            Dim finalName As String = name
            Dim incrementalName As SmartSenseIncrementalIdentifier = SmartSenseIncrementalIdentifier.GetIncrementalIdentifier(name)
            ' An identifier with no numeric part starts at 0, so the first candidate tried is
            ' number 1. A name not yet in use is returned unchanged. Name checks ignore case, so a
            ' name differing only in case counts as taken.
            If Not incrementalName.Index.HasValue Then
                incrementalName.Index = 0
            End If
            While ValueExists(finalName)
                incrementalName.Index += 1
                finalName = incrementalName.ToString
            End While
            Return finalName
        End Function

        ''' <summary>
        ''' Tries to auto-rename the name of a value if it starts with a given value based on a new Prefix
        ''' </summary>
        ''' <param name="value">The value on which the auto renaming must be applied.</param>
        ''' <param name="oldPrefix">The old prefix used to compose the old value name.</param>
        ''' <param name="newPrefix">The new prefix that must be used to compose the value name.</param>
        ''' <returns>True if value name was successfully auto-renamed, false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function TryAutoRenameValueNamePrefix(value As SmartSenseValue, oldPrefix As String, newPrefix As String) As Boolean
            If value Is Nothing Then
                Return False
            End If

            ' StartsWith here is case-sensitive and culture-sensitive, and a null oldPrefix
            ' throws. For example, with prefixes "AHU1_" and "AHU2_", the name "AHU1_Temp" becomes
            ' "AHU2_Temp", or a numbered variant of it if that name is taken.
            If Not value.Name.Value.StartsWith(oldPrefix) Then
                Return False
            End If

            Dim startIndex As Integer = oldPrefix.Length
            value.Name.Value = GetUniqueValueName(newPrefix & value.Name.Value.Remove(0, startIndex))

            Return True
        End Function

        ''' <summary>
        ''' Retrieves a given value based on its name. Note that names are
        ''' unique
        ''' </summary>
        ''' <param name="name">The name of the value to retrieve.</param>
        ''' <returns>The value, or Nothing if not found.</returns>
        ''' <remarks></remarks>
        Public Function GetValue(ByVal name As String) As SmartSenseValue
            ' The match ignores case using the invariant culture, which agrees with
            ' EnsureNamesUnique treating such names as the same.
            Return m_Values.FirstOrDefault(Function(v As SmartSenseValue) String.Equals(v.Name.Value, name, StringComparison.InvariantCultureIgnoreCase))
        End Function

        ''' <summary>
        ''' Retrieves a given value based on its index.
        ''' </summary>
        ''' <param name="index">The index of the value to retrieve.</param>
        ''' <returns>The value, or Nothing if not found.</returns>
        ''' <remarks></remarks>
        Public Function GetValue(ByVal index As Integer) As SmartSenseValue
            ' Linear scan. Indices are looked up by the value's Index property, not by position in
            ' the collection.
            Return m_Values.FirstOrDefault(Function(v As SmartSenseValue) v.Index = index)
        End Function

        ''' <summary>
        ''' Adds a value object to the manager. Added values can live without being
        ''' used by project items. Ie, values defined in profiles.
        ''' </summary>
        ''' <param name="value">The value object to add.</param>
        ''' <remarks></remarks>
        Public Sub AddValue(ByVal value As SmartSenseValue)
            AddValue(value, False)
        End Sub

        ''' <summary>
        ''' Adds a value object to the manager. Added values can live without being
        ''' used by project items. Ie, values defined in profiles.
        ''' </summary>
        ''' <param name="value">The value object to add.</param>
        ''' <param name="acquireNextValueIndex">This indicates if the next available value index 
        ''' must be acquired for the value. If false, value index already specified will be used.</param>
        ''' <remarks></remarks>
        Public Sub AddValue(value As SmartSenseValue, acquireNextValueIndex As Boolean)
            If acquireNextValueIndex Then
                ' ChangeIndex overwrites whatever index the value carried with a freshly allocated
                ' dynamic one.
                value.ChangeIndex(GetNextAvailableValueIndex())
                m_Values.Add(value)
            Else
                ' Verify that an existing value with same index is not already existing. 
                Dim existingValue As SmartSenseValue = GetValue(value.Index)
                If existingValue IsNot Nothing Then
                    m_Values.Remove(existingValue)
                End If
                m_Values.Add(value)
            End If
        End Sub

        ''' <summary>
        ''' Removes a value based on its index.
        ''' </summary>
        ''' <param name="valueIndex">The index of the value to remove.</param>
        ''' <returns>True if the value was successfully removed, false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function RemoveValue(ByVal valueIndex As Integer) As Boolean
            Dim value As SmartSenseValue = GetValue(valueIndex)
            If value Is Nothing Then
                Return False
            End If
            Return RemoveValue(value)
        End Function

        ''' <summary>
        ''' Removes a value object from the manager.
        ''' </summary>
        ''' <param name="value">The value object to remove.</param>
        ''' <returns>True if the value was successfully removed, false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function RemoveValue(ByVal value As SmartSenseValue) As Boolean
            ' Removal goes through the Removed handler, which raises ValueRemoved and releases the
            ' value's users.
            Return m_Values.Remove(value)
        End Function

        ''' <summary>
        ''' Tries to remove an auto-generated value if it is no longer used by any value users.
        ''' </summary>
        ''' <param name="valueIndex">The index of the value to try to remove.</param>
        ''' <param name="valueCrc">The optional value crc to use for comparison, if any.</param>
        ''' <returns>True if the value was successfully removed, false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function TryRemoveAutoValueIfUnused(valueIndex As Integer, valueCrc As Nullable(Of UInt32)) As Boolean
            Dim value As SmartSenseValue = GetValue(valueIndex)
            If value Is Nothing Then
                Return False
            End If

            ' With a CRC given, the value is removed only if its current configuration CRC still
            ' matches. This way a value changed since the caller recorded the CRC is kept.
            If valueCrc.HasValue Then
                If valueCrc <> value.ComputeConfigurationCrc() Then
                    Return False
                End If
            End If

            Return TryRemoveAutoValueIfUnused(value)
        End Function

        ''' <summary>
        ''' Tries to remove an auto-generated value if it is no longer used by any value users.
        ''' </summary>
        ''' <param name="valueIndex">The index of the value to try to remove.</param>
        ''' <returns>True if the value was successfully removed, false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function TryRemoveAutoValueIfUnused(valueIndex As Integer) As Boolean
            Dim value As SmartSenseValue = GetValue(valueIndex)
            If value Is Nothing Then
                Return False
            End If
            Return TryRemoveAutoValueIfUnused(value)
        End Function

        ''' <summary>
        ''' Tries to remove an auto-generated value if it is no longer used by any value users.
        ''' </summary>
        ''' <param name="value">The value object to try to remove.</param>
        ''' <returns>True if the value was successfully removed, false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function TryRemoveAutoValueIfUnused(value As SmartSenseValue) As Boolean
            If value.DataSourceType.Value = SmartSenseValueDataSourceType.Program Then
                Return False
            End If

            If value.ValueUsers.Count > 0 Then
                Return False
            End If

            Return RemoveValue(value)
        End Function

        ''' <summary>
        ''' Returns whether a given value name is already in use in the manager.
        ''' </summary>
        ''' <param name="name">The name to verify.</param>
        ''' <returns>True if a value with this name exists in the manager.
        ''' False otherwise.</returns>
        ''' <remarks></remarks>
        Public Function ValueExists(ByVal name As String) As Boolean
            Return GetValue(name) IsNot Nothing
        End Function

        ''' <summary>
        ''' Returns whether a given value index is already in use in the manager.
        ''' </summary>
        ''' <param name="index">The index to verify.</param>
        ''' <returns>True if a value with this index exists in the manager.
        ''' False otherwise.</returns>
        ''' <remarks></remarks>
        Public Function ValueExists(ByVal index As Integer) As Boolean
            Return GetValue(index) IsNot Nothing
        End Function

        ''' <summary>
        ''' Notifies the value manager that a value user starts consuming a given value index.
        ''' </summary>
        ''' <param name="valueIndex">The value index starting to be used.</param>
        ''' <param name="valueUser">The value user starting to use the value.</param>
        ''' <returns>True if the value user is successfully acquired, false otherwise.</returns>
        ''' <remarks></remarks>
        Public Function AcquireValue(valueIndex As Integer, valueUser As ISmartSenseValueUser) As Boolean
            Dim value As SmartSenseValue = GetValue(valueIndex)
            ' A user already registered on the value is not added twice. The call returns False
            ' both for that case and for an unknown index.
            If value IsNot Nothing AndAlso Not value.ValueUsers.Contains(valueUser) Then
                value.ValueUsers.Add(valueUser)
            Else
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Notifies the value manager that all value users stopped consuming a given value index.
        ''' </summary>
        ''' <param name="valueIndex">The value index to release.</param>
        ''' <remarks></remarks>
        Public Sub ReleaseValue(valueIndex As Integer)
            Dim value As SmartSenseValue = GetValue(valueIndex)
            If value IsNot Nothing Then
                ' Users are removed from the last to the first, so each removal does not shift the
                ' entries still to be visited.
                For valueUserIndex As Integer = value.ValueUsers.Count - 1 To 0 Step -1
                    value.ValueUsers.Remove(value.ValueUsers(valueUserIndex))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Notifies the value manager that a value user stopped consuming a given value index.
        ''' </summary>
        ''' <param name="valueIndex">The value index to release.</param>
        ''' <param name="valueUser">The value user to release.</param>
        ''' <remarks></remarks>
        Public Sub ReleaseValue(valueIndex As Integer, valueUser As ISmartSenseValueUser)
            Dim value As SmartSenseValue = GetValue(valueIndex)
            If value IsNot Nothing Then
                ' Only the given user is dropped. Other users of the value stay registered.
                value.ValueUsers.Remove(valueUser)
            End If
        End Sub

        ''' <summary>
        ''' Notifies that a new value user started using a given value index.
        ''' </summary>
        ''' <param name="e">Information regarding the value user added event.</param>
        ''' <remarks></remarks>
        Public Sub NotifyValueUserAdded(e As SmartSenseValueUserAddedEventArgs)
            OnValueUserAdded(e)
        End Sub

        ''' <summary>
        ''' Raised when a new value user started using a given value index.
        ''' </summary>
        ''' <param name="e">Information regarding the value user added event.</param>
        ''' <remarks></remarks>
        Private Sub OnValueUserAdded(e As SmartSenseValueUserAddedEventArgs)
            RaiseEvent ValueUserAdded(Me, e)
        End Sub

        ''' <summary>
        ''' Notifies that a value user stopped using a given value index.
        ''' </summary>
        ''' <param name="e">Information regarding the value user removed event.</param>
        ''' <remarks></remarks>
        Public Sub NotifyValueUserRemoved(e As SmartSenseValueUserRemovedEventArgs)
            OnValueUserRemoved(e)
        End Sub

        ''' <summary>
        ''' Raised when a value user stopped using a given value index.
        ''' </summary>
        ''' <param name="e">Information regarding the value user removed event.</param>
        ''' <remarks></remarks>
        Private Sub OnValueUserRemoved(e As SmartSenseValueUserRemovedEventArgs)
            RaiseEvent ValueUserRemoved(Me, e)
        End Sub

#End Region

#Region " Value Manufacturing "

        ''' <summary>
        ''' Create value for settable property.
        ''' </summary>
        Public Function CreateValue(valueType As SmartSenseValueType) As SmartSenseValue
            Return CreateValue(valueType, SmartSenseCategory.Unspecified)
        End Function

        ''' <summary>
        ''' Create value for settable property.
        ''' </summary>
        Public Function CreateValue(valueType As SmartSenseValueType, valueCategory As SmartSenseCategory) As SmartSenseValue
            ' Values created without an explicit data source are Program values, which
            ' TryRemoveAutoValueIfUnused never removes.
            Return CreateValue(valueType, valueCategory, SmartSenseValueDataSourceType.Program)
        End Function

        ''' <summary>
        ''' Create value for settable property.
        ''' </summary>
        Public Function CreateValue(valueType As SmartSenseValueType, valueCategory As SmartSenseCategory, dataSourceType As SmartSenseValueDataSourceType) As SmartSenseValue
            Return CreateValue(valueType, valueCategory, dataSourceType, GetNextAvailableValueIndex())
        End Function

        ''' <summary>
        ''' Create value for settable property.
        ''' </summary>
        Public Function CreateValue(valueType As SmartSenseValueType, valueCategory As SmartSenseCategory, dataSourceType As SmartSenseValueDataSourceType, index As Integer) As SmartSenseValue
            ' Create value if does not exists.
            Dim value As SmartSenseValue = GetValue(index)
            If value Is Nothing Then
                value = Factory.CreateValue(valueType, index)
                value.SetCategoryValue(valueCategory)
                value.SetDataSourceTypeValue(dataSourceType)
                value.Save()
                AddValue(value)
            End If
            Return value
        End Function

        ''' <summary>
        ''' Create value based on a template.
        ''' </summary>
        Public Function CreateValue(valueTemplate As SmartSenseValueTemplate) As SmartSenseValue
            If valueTemplate Is Nothing Then
                Return Nothing
            End If

            ' Create value.
            Dim newValue As SmartSenseValue = Me.CreateValue(valueTemplate.ValueType, valueTemplate.ValueCategory)
            ' The template's values are applied after the value has been created, saved and added,
            ' so any name it sets is made unique against the existing values.
            If newValue IsNot Nothing Then
                ApplyTemplate(newValue, valueTemplate)
            End If
            Return newValue
        End Function

        ''' <summary>
        ''' Apply a template to a value.
        ''' </summary>
        Public Sub ApplyTemplate(value As SmartSenseValue, valueTemplate As SmartSenseValueTemplate)
            If value Is Nothing OrElse valueTemplate Is Nothing Then
                Return
            End If

            ' Set properties values.
            value.BeginUpdate()
            Try
                For Each propertyValue In valueTemplate.PropertiesValues
                    ' A property whose query does not resolve, or whose assignment throws, is
                    ' skipped so the rest of the template is still applied.
                    Try
                        ' Attempts to resolve the property for a given query.
                        Dim prop As ObjectProperty
                        ' Template keys are property queries resolved against this value, not
                        ' plain property names.
                        prop = ObjectPropertyQueryHelper.TryResolvePropertyFromQuery(value, propertyValue.Key)

                        ' If property was found...
                        If prop IsNot Nothing Then

                            ' Name is special.
                            If prop Is value.Name Then
                                If Not String.Equals(CStr(prop.Value), CStr(propertyValue.Value), StringComparison.InvariantCultureIgnoreCase) Then
                                    prop.Value = GetUniqueValueName(CStr(propertyValue.Value))
                                End If
                            Else
                                prop.Value = propertyValue.Value
                            End If

                            ' Save the calculated value.
                            prop.Save()
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Catch ex As Exception
            Finally
                ' EndUpdate sits in Finally so that every BeginUpdate is closed, even when
                ' applying the template throws.
                value.EndUpdate()
            End Try
        End Sub

#End Region

#Region " Measurement System "

        ''' <summary>
        ''' Method invoked when system measurement changes.
        ''' </summary>
        ''' <param name="newSystem">The new system to use.</param>
        ''' <remarks></remarks>
        Public Sub ChangeMeasurementSystem(newSystem As MeasurementSystem)
            ' Changes internal values.
            ChangeInternalElevationValue(newSystem)
            ChangeInternalSpaceTempValue(newSystem)

            ' Change local sensor temperature values.
            ChangeTemperatureValuesUnits(newSystem)

        End Sub

        ''' <summary>
        ''' Change internal elevation value based on the new measurement system.
        ''' </summary>
        ''' <param name="newSystem">The new system to use.</param>
        ''' <remarks></remarks>
        Private Sub ChangeInternalElevationValue(newSystem As MeasurementSystem)
            Dim elevationValue As SmartSenseNumericValue = TryCast(Me.GetValue(SmartSenseInternalValues.Elevation), SmartSenseNumericValue)
            If elevationValue IsNot Nothing Then
                ' Any system other than US gets the metric template.
                Dim valueTemplate As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalElevationMetricValueTemplate")
                If newSystem = MeasurementSystem.US Then
                    valueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalElevationUSValueTemplate")
                End If
                Me.ApplyTemplate(elevationValue, valueTemplate)
            End If
        End Sub

        ''' <summary>
        ''' Change internal temperature value based on the new measurement system.
        ''' </summary>
        ''' <param name="newSystem">The new system to use.</param>
        ''' <remarks></remarks>
        Private Sub ChangeInternalSpaceTempValue(newSystem As MeasurementSystem)
            Dim spaceTempSetpointValue As SmartSenseNumericValue = TryCast(Me.GetValue(SmartSenseInternalValues.Temperature), SmartSenseNumericValue)
            If spaceTempSetpointValue IsNot Nothing Then
                ' Any system other than US gets the metric template.
                Dim valueTemplate As SmartSenseValueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalTemperatureMetricValueTemplate")
                If newSystem = MeasurementSystem.US Then
                    valueTemplate = SmartSenseValueTemplateManager.GetValueTemplate("InternalTemperatureUSValueTemplate")
                End If
                Me.ApplyTemplate(spaceTempSetpointValue, valueTemplate)
            End If
        End Sub

        ''' <summary>
        ''' Change local sensor temperature values based on the new measurement system.
        ''' </summary>
        ''' <param name="newSystem">The new system to use.</param>
        ''' <remarks></remarks>
        Private Sub ChangeTemperatureValuesUnits(newSystem As MeasurementSystem)
            ' Only the Unit property is rewritten and saved here. This covers every numeric value,
            ' including the internal space value that ChangeInternalSpaceTempValue has just
            ' handled.
            For Each valueItem As SmartSenseNumericValue In Me.GetValues(SmartSenseValueType.Numeric)
                Dim isUsTempUnit As Boolean = True
                ' Each Case compares True against a Boolean test, so the first Case whose unit
                ' test holds is the one that runs. Units other than these four are left alone, and
                ' a unit already in the target system is not touched.
                Select Case isUsTempUnit
                    Case valueItem.Unit.Value = EngineeringUnits.UnitCelsius
                        If newSystem = MeasurementSystem.US Then
                            valueItem.Unit.Value = EngineeringUnits.UnitFahrenheit
                            valueItem.Unit.Save()
                        End If
                    Case valueItem.Unit.Value = EngineeringUnits.UnitDeltaCelsius
                        If newSystem = MeasurementSystem.US Then
                            valueItem.Unit.Value = EngineeringUnits.UnitDeltaFahrenheit
                            valueItem.Unit.Save()
                        End If
                    Case valueItem.Unit.Value = EngineeringUnits.UnitFahrenheit
                        If newSystem = MeasurementSystem.Metric Then
                            valueItem.Unit.Value = EngineeringUnits.UnitCelsius
                            valueItem.Unit.Save()
                        End If
                    Case valueItem.Unit.Value = EngineeringUnits.UnitDeltaFahrenheit
                        If newSystem = MeasurementSystem.Metric Then
                            valueItem.Unit.Value = EngineeringUnits.UnitDeltaCelsius
                            valueItem.Unit.Save()
                        End If
                End Select
            Next
        End Sub

#End Region

#Region " Smart Sense Values Item Persistency "

        ''' <summary>
        ''' Save given data.
        ''' </summary>
        Public Sub Save() Implements ICancellableState.Save
            If Values IsNot Nothing Then
                Values.Save()

                ' Refresh state
                BackupValues()
            End If
        End Sub

        ''' <summary>
        ''' Cancel item to always reload last item info.
        ''' </summary>
        Public Sub Cancel() Implements ICancellableState.Cancel
            If Values IsNot Nothing Then
                Values.Cancel()

                ' Refresh state
                BackupValues()
            End If
        End Sub

        ''' <summary>
        ''' Called to check if modifications were made to register profile item.
        ''' </summary>
        ''' <returns>True if modifications were made to current one, False otherwise.</returns>
        Public Function HasChanged() As Boolean Implements ICancellableState.HasChanged
            If Values Is Nothing Then
                Return False
            End If

            If Values.HasChanged() Then
                Return True
            End If

            ' Values.HasChanged covers edits inside items. This comparison against the snapshot
            ' covers values added or removed since the last Save, Cancel or backup.
            Return Not CollectionTools.ListsEqual(m_OldValueItems, Values)
        End Function

        ''' <summary>
        ''' Backup values list.
        ''' </summary>
        Private Sub BackupValues()
            ' Store original values for later change calculation.
            m_OldValueItems = New List(Of SmartSenseValue)
            For Each value In Values
                m_OldValueItems.Add(value)
            Next
        End Sub

#End Region

    End Class

End Namespace
