Imports System.IO
Imports System.ComponentModel
Imports Braretix.Gpl.Model.BlockReplace
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Network.Data
Imports Braretix.Shared.Configuration
Imports System.Xml
Imports Braretix.Shared
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Network.Data.Services
Imports System.Timers
Imports Braretix.Shared.Runtime

Namespace Platforms
    ''' <summary>
    ''' Owns the device link, a background state-refresh timer, registered services and the lazily
    ''' built per-platform helpers. Dispose releases the timer, the services and the requirement
    ''' manager.
    ''' </summary>
    Public MustInherit Class Platform
        Implements IDisposable

#Region "Members"
        Private Shared m_IsDebugVersion As Boolean ' Keep track whether program is running in debug mode or running compiled program

        'Platform Extensions
        Private Shared _RegisteredExtensionTypes As New List(Of Tuple(Of Type, Type)) ' Keep track of all the different assembly extension to different platforms

        Private m_Device As IDevice
        Private m_SynchronizingObject As ISynchronizeInvoke
        Private WithEvents m_StateRefreshTimer As System.Timers.Timer
        Private ReadOnly m_StateRefreshLock As New Object()
        Private m_StateRefreshActive As Boolean
        Private m_Debugger As Debug.GplDebugger
        Private m_Compiler As Compilation.IProjectCompiler
        Private m_WorkOffline As Boolean
        ' The version of the device
        Private m_DeviceVersion As Version
        Private m_Services As New List(Of Object)
        Private m_SupportedResourceTypes As List(Of Type)
        Private m_Extensions As List(Of PlatformExtension)
        Private m_BlockReplaceManager As BlockReplace.BlockReplaceManager = Nothing
        Private m_DefaultEnumMemberRepresentationMapper As EnumMemberRepresentationMapper = Nothing
        Private m_DefaultVariableNameResolver As ObjectTypePropertyNameAliasCollection = Nothing
        Private m_InheritedTypesSurrogateResolver As PlatformInheritedTypesSurrogateResolver = New PlatformInheritedTypesSurrogateResolver()
        Private m_DeviceRequirementManager As DeviceRequirementManager = Nothing
#End Region

#Region "Factories"
        Public MustOverride Function CreateDebugger() As Debug.GplDebugger
        Public MustOverride Function CreateCompiler() As Compilation.IProjectCompiler
        Public MustOverride Function CreateOutputSender() As Compilation.OutputSender
#End Region

#Region "Methods"
        Public MustOverride Function GetDefaultToolbox() As Toolbox
        Public MustOverride Function GetMaximumNumberOfResource(resourceType As Type) As Integer

        ''' <summary>
        ''' Validates that the device contained in this platform is ready to start debugging
        ''' </summary>
        ''' <returns>True of the device is ready, false otherwise</returns>
        ''' <remarks></remarks>
        Public MustOverride Function IsDeviceReadyToDebug(ByVal compiler As Compilation.IProjectCompiler) As Boolean

        ''' <summary>
        ''' Function is used to check the current communication status with the device
        ''' </summary>
        ''' <returns>True of the device is online, false otherwise</returns>
        ''' <remarks> When using localhost, always returns true </remarks>
        Public MustOverride Function IsDeviceCurrentlyOnline() As Boolean

        ''' <summary>
        ''' Creates a Synchronization manager that handles synchronization between the device and the Website
        ''' </summary>
        ''' <returns>Synchronization manager that handles synchronization between the device and the Website</returns>
        ''' <remarks>Platforms without Website synchronization return Nothing/Null</remarks>
        Public MustOverride Function CreateSynchronizationManager() As Configuration.SynchronizationManager
#End Region

#Region "Properties"
        Public MustOverride ReadOnly Property DeviceIsOnline As Boolean

        Public MustOverride ReadOnly Property DefaultEndianness As Endianness

        Public Overridable ReadOnly Property Device As IDevice
            Get
                Return m_Device
            End Get
        End Property

        Public ReadOnly Property SynchronizingObject As ISynchronizeInvoke
            Get
                Return m_SynchronizingObject
            End Get
        End Property

        Public ReadOnly Property Debugger As Debug.GplDebugger
            Get
                ' A Nothing returned by the factory is not cached, so the factory runs again on
                ' the next access. There is no locking.
                If (m_Debugger Is Nothing) Then
                    m_Debugger = CreateDebugger()
                End If
                Return m_Debugger
            End Get
        End Property

        Public ReadOnly Property Compiler As Compilation.IProjectCompiler
            Get
                If (m_Compiler Is Nothing) Then
                    m_Compiler = CreateCompiler()
                End If
                Return m_Compiler
            End Get
        End Property

        Public Property WorkOffline As Boolean
            Get
                Return m_WorkOffline
            End Get
            Set(value As Boolean)
                ' The event is raised only on an actual change, never when the same value is set
                ' again.
                If (m_WorkOffline <> value) Then
                    m_WorkOffline = value
                    OnDeviceConnectionStateChanged(EventArgs.Empty)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Return the version of the device
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>If device version is unknown, default is most recent version</remarks>
        Public ReadOnly Property DeviceVersion As Version
            Get
                If (m_DeviceVersion Is Nothing AndAlso DeviceIsOnline) Then
                    RefreshDeviceVersion()
                    ' This can return Nothing: when the device is online but ReadVersionFromDevice
                    ' fails, RefreshDeviceVersion leaves the field Nothing. The 1000.0 fallback
                    ' applies only while the device reports offline.
                    Return m_DeviceVersion
                ElseIf (m_DeviceVersion Is Nothing) Then
                    ' Version 1000.0 compares greater than any real version below 1000, so version
                    ' gates treat an unknown device as the newest one. The fallback is not cached,
                    ' and the next access retries the read once the device is online.
                    Return New Version(1000, 0)
                Else
                    Return m_DeviceVersion
                End If
            End Get
        End Property

        ''' <summary>
        ''' Indicates whatever this plaform have background tasks
        ''' </summary>
        ''' <remarks>
        ''' This property is used in Tools>Options>Dashboard>Display drawing of processing time.
        ''' If this property is set to false it will not be possible to enable this option.
        ''' Current analysis impact of this change is relatively small so this option may not
        ''' be very usefull.
        ''' </remarks>
        Public Overridable ReadOnly Property SupportsBackgroundOperations As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Indicates if backup to devices is supported for this platform
        ''' </summary>
        Public Overridable ReadOnly Property SupportsBackupToDevice As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Indicates if this platform supports unlimited amout of resources
        ''' </summary>
        ''' <remarks>The unlimited amount of resources would cause FieldComboEditor to display the textbox
        ''' instead of the combobox</remarks>
        Public Overridable ReadOnly Property SupportsUnlimitedNumberOfResources As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property DeviceStateRefreshThrottleInterval As Integer
            Get
                Return ConfigurationTools.GetSection(Of PlatformConfigurationSection)().DeviceStateRefreshThrottleInterval
            End Get
        End Property

        ''' <summary>
        ''' Indicate if the platform supports live configuration
        ''' </summary>
        ''' <remarks>By default, all platform support live configuration. When a platform does not support live
        ''' configuration, it changes the configuration of the resource functionblock once debugging is turned on</remarks>
        Public Overridable ReadOnly Property LiveConfiguration As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Indicate if the platform supports turning off debugging (turning debuggin off cause commissionables objects to
        ''' reset)
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable ReadOnly Property AllowTurningOffDebugging As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property DefaultEnumMemberRepresentationMapper As EnumMemberRepresentationMapper
            Get
                If m_DefaultEnumMemberRepresentationMapper Is Nothing Then
                    ' Extensions add their entries on first use only, so extensions registered
                    ' later are missed.
                    m_DefaultEnumMemberRepresentationMapper = New EnumMemberRepresentationMapper()
                    InitializeEnumMemberRepresentationMapper(m_DefaultEnumMemberRepresentationMapper)
                End If

                Return m_DefaultEnumMemberRepresentationMapper
            End Get
        End Property

        Public Overridable ReadOnly Property DefaultVariableNameResolver As ObjectTypePropertyNameAliasCollection
            Get
                If (m_DefaultVariableNameResolver Is Nothing) Then
                    m_DefaultVariableNameResolver = New ObjectTypePropertyNameAliasCollection()
                    InitializeVariableNameResolver(m_DefaultVariableNameResolver)
                End If

                Return m_DefaultVariableNameResolver
            End Get
        End Property
#End Region

#Region "Class properties"
        ''' <summary>
        ''' Indicate whatever the current version is debug or release version
        ''' </summary>
        Public Shared ReadOnly Property IsDebugVersion() As Boolean
            Get
                Return m_IsDebugVersion
            End Get
        End Property

        Public ReadOnly Property InheritedTypesSurrogateResolver As PlatformInheritedTypesSurrogateResolver
            Get
                Return m_InheritedTypesSurrogateResolver
            End Get
        End Property

#End Region

#Region "Class Methods"
        Public Shared Function ResolveInheritedTypeSurrogate(ByVal platform As Platform, ByVal type As System.Type) As System.Type
            If (platform IsNot Nothing) Then
                Return platform.InheritedTypesSurrogateResolver.Resolve(type)
            Else
                Return type
            End If
        End Function

        Public Shared Function ResolveInheritedTypeSurrogate(ByVal platform As Platform, ByVal typeFullName As String) As System.Type
            If (platform IsNot Nothing) Then
                Return platform.InheritedTypesSurrogateResolver.Resolve(typeFullName)
            Else
                Return Nothing
            End If
        End Function

        Public Shared Function CreateSurrogateInstance(ByVal platform As Platform, ByVal type As System.Type) As Object
            If (platform IsNot Nothing) Then
                Return platform.InheritedTypesSurrogateResolver.CreateInstance(type)
            Else
                Return Activator.CreateInstance(type)
            End If
        End Function

        Public Shared Function CreateSurrogateInstance(ByVal platform As Platform, ByVal type As System.Type, ByVal ParamArray args() As Object) As Object
            If (platform IsNot Nothing) Then
                Return platform.InheritedTypesSurrogateResolver.CreateInstance(type, args)
            Else
                Return Activator.CreateInstance(type, args)
            End If
        End Function

        Public Shared Function CreateSurrogateInstance(Of T)(ByVal platform As Platform) As T
            If (platform IsNot Nothing) Then
                Return platform.InheritedTypesSurrogateResolver.CreateInstance(Of T)
            Else
                Return DirectCast(Activator.CreateInstance(GetType(T)), T)
            End If
        End Function

        Public Shared Function CreateSurrogateInstance(Of T)(ByVal platform As Platform, ByVal ParamArray args() As Object) As T
            If (platform IsNot Nothing) Then
                Return platform.InheritedTypesSurrogateResolver.CreateInstance(Of T)(args)
            Else
                Return DirectCast(Activator.CreateInstance(GetType(T), args), T)
            End If
        End Function

        Public Shared Function GetInvalidFilenameChars() As Char()
            ' Both '-' and the apostrophe count as invalid here, beyond the characters the file
            ' system rejects.
            Return New Char() {"'"c, """"c, "/"c, "\"c, ":"c, "*"c, "?"c, "<"c, ">"c, "|"c, "-"c}
        End Function

        ''' <summary>
        ''' Sets the m_IsDebugVersion according to whether we are executing in debug or release mode.
        ''' </summary>
        ''' <remarks></remarks>
        <Diagnostics.Conditional("DEBUG")> _
        Private Shared Sub SetDebugVariable()
            m_IsDebugVersion = True
        End Sub

#End Region

#Region "Construction"
        Protected Sub New(ByVal device As IDevice, ByVal synchronizingObject As ISynchronizeInvoke)
            m_Device = device
            m_SynchronizingObject = synchronizingObject

            ' Starts the refresh state timer (checks if it is enabled)
            StartStateRefresh()
        End Sub
#End Region

#Region "IDisposable"
        Public Event Disposing(ByVal sender As Object, ByVal e As EventArgs)
        Public Event Disposed(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' Dispose of the platform
        ''' </summary>
        ''' <remarks>This method is meant to be overridden to release allocated resources</remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Disposing is raised before resources are released and Disposed after. Each call
            ' raises both again.
            RaiseEvent Disposing(Me, EventArgs.Empty)

            InternalDispose()
            RaiseEvent Disposed(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub InternalDispose()
            SyncLock m_StateRefreshLock
                m_StateRefreshActive = False
                If (m_StateRefreshTimer IsNot Nothing) Then
                    ' The timer is stopped before disposal so that no further Elapsed ticks start.
                    m_StateRefreshTimer.Stop()
                    m_StateRefreshTimer.Dispose()
                    m_StateRefreshTimer = Nothing
                End If
            End SyncLock

            ' Only services that implement IDisposable are disposed, and the list is emptied
            ' afterwards.
            For Each element As Object In m_Services
                If TypeOf (element) Is IDisposable Then
                    DirectCast(element, IDisposable).Dispose()
                End If
            Next element
            m_Services.Clear()

            If m_DeviceRequirementManager IsNot Nothing Then
                m_DeviceRequirementManager.Dispose()
                m_DeviceRequirementManager = Nothing
            End If
        End Sub
#End Region

#Region "Services"
        Public Sub AddService(ByVal service As Object)
            Dim currentService As Object
            For i As Integer = 0 To m_Services.Count - 1
                currentService = m_Services(i)
                ' Replace the current service if the type is the same
                If currentService.GetType Is service.GetType Then
                    m_Services.RemoveAt(i)
                    Exit For
                End If
            Next
            m_Services.Add(service)
        End Sub

        Public Function GetService(ByVal serviceType As Type) As Object
            For Each s As Object In m_Services
                ' The first assignable service in list order wins. A service of a base type and
                ' one of a derived type can coexist, and a lookup of the base type returns
                ' whichever comes first.
                If serviceType.IsAssignableFrom(s.GetType) Then Return s
            Next
            Return Nothing
        End Function

        Public Function GetService(Of T)() As T
            Return GetService(GetType(T))
        End Function
#End Region

#Region "State refresh"
        ''' <summary>
        ''' Starts the timer that refreshes the device state at regular interval
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StartStateRefresh()
            Dim section As PlatformConfigurationSection
            section = ConfigurationTools.GetSection(Of PlatformConfigurationSection)()

            ' We don't use the method DeviceRefreshEnabled of the GeneralSettings class, because this class has the information of whether it is enabled or not
            If (section.AutoRefreshDeviceState AndAlso SupportsBackgroundOperations) Then
                If (m_StateRefreshTimer Is Nothing) Then
                    m_StateRefreshTimer = New System.Timers.Timer()
                    ' Interval of the timer (shortened by a factor of 3 to increase update speed)
                    m_StateRefreshTimer.Interval = section.DeviceStateRefreshThrottleInterval / 3.0
                End If
                m_StateRefreshActive = True
                m_StateRefreshTimer.Enabled = True
                m_StateRefreshTimer.Start()
            End If
        End Sub

        ''' <summary>
        ''' Stops the timer that refreshes the device state at regular interval
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StopStateRefresh()
            SyncLock m_StateRefreshLock
                m_StateRefreshActive = False
                If (m_StateRefreshTimer IsNot Nothing) Then
                    m_StateRefreshTimer.Enabled = False
                    m_StateRefreshTimer.Stop()
                End If
            End SyncLock
        End Sub

        Private Sub m_StateRefreshTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_StateRefreshTimer.Elapsed
            ' The timer is stopped during the online check so that a slow check cannot overlap the
            ' next tick. The next tick then comes a full interval after the check ends. Elapsed
            ' runs on a thread-pool thread, since no SynchronizingObject is given to the timer.
            Dim timer As System.Timers.Timer = DirectCast(sender, System.Timers.Timer)
            timer.Stop()
            ' The result is unused; reading DeviceIsOnline is the refresh itself.
            Dim state As Boolean = DeviceIsOnline  ' Tries to refresh the device state
            SyncLock m_StateRefreshLock
                If (m_StateRefreshActive AndAlso m_StateRefreshTimer Is timer) Then timer.Start()
            End SyncLock
        End Sub

#End Region

#Region "Platform Extensions"
        ''' <summary>
        ''' The registry is shared by all platforms, is not locked, and accepts duplicates. A
        ''' platform that has already built its extension list does not see registrations made after
        ''' that.
        ''' </summary>
        Public Shared Sub RegisterPlatformExtension(extendedType As Type, extensionType As Type)
            _RegisteredExtensionTypes.Add(New Tuple(Of Type, Type)(extendedType, extensionType))
        End Sub

        Public Function GetPlatformExtensions() As IEnumerable(Of PlatformExtension)
            If (m_Extensions Is Nothing) Then InternalInitializePlatformExtensions()
            Return m_Extensions
        End Function

        Protected Sub InitializePlatformExtensions()
            If (m_Extensions Is Nothing) Then InternalInitializePlatformExtensions()
        End Sub

        Private Sub InternalInitializePlatformExtensions()
            m_Extensions = New List(Of PlatformExtension)()

            For Each tuple As Tuple(Of Type, Type) In _RegisteredExtensionTypes
                ' Only an exact type match counts. Extensions registered for a base platform type
                ' are not picked up by its subclasses. Each extension type needs a constructor
                ' taking the platform as its only argument.
                If tuple.Item1 Is Me.GetType = True Then
                    m_Extensions.Add(DirectCast(Activator.CreateInstance(tuple.Item2, New Object() {Me}), PlatformExtension))
                End If
            Next
        End Sub

        Public Shared Function GetExtensionsForPlatformType(platformType As Type) As IEnumerable(Of Type)
            ' The query is deferred, so it reads the shared registry at the moment it is
            ' enumerated.
            Return From extensionTuple In _RegisteredExtensionTypes
                   Where extensionTuple.Item1 Is platformType
                   Select extensionTuple.Item2
        End Function

#End Region

#Region "Platform Requirements"

        ''' <summary>
        ''' Check if this platforms supports the specified requirement
        ''' </summary>
        ''' <param name="requirementName"></param>
        ''' <returns></returns>
        Public Overridable Function SupportsRequirement(requirementName As String) As Boolean
            Return False
        End Function

        Public Overridable Function SupportsRequirements(requirements As IEnumerable(Of String)) As Boolean
            For Each requirement In requirements
                ' An empty requirement list returns True.
                If SupportsRequirement(requirement) = False Then Return False
            Next

            Return True
        End Function

        ''' <summary>
        ''' Check if this shape is supported on this platform
        ''' </summary>
        ''' <param name="shape"></param>
        ''' <returns></returns>
        Public Overridable Function IsShapeSupported(ByVal shape As Shape) As Boolean
            Dim attributes As Attribute() = shape.GetType.GetCustomAttributes(GetType(PlatformRequirementAttribute), True)
            ' A shape with no requirement attributes is always supported. Otherwise every
            ' attribute, inherited ones included, must accept this platform.
            If attributes.Length = 0 Then Return True
            For Each attribute As Attribute In attributes
                If DirectCast(attribute, PlatformRequirementAttribute).IsSupported(Me) = False Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Perform validation of the specified shape properties... throws exception on error
        ''' </summary>
        ''' <param name="shape"></param>
        Public Overridable Sub VerifyRequirementsForShape(shape As Shape)
            Dim attributes As Attribute() = shape.GetType.GetCustomAttributes(GetType(PlatformRequirementAttribute), True)

            For Each attribute As Attribute In attributes
                ' Each attribute's Validate is expected to throw on failure; nothing here collects
                ' errors.
                DirectCast(attribute, PlatformRequirementAttribute).Validate(Me, shape)
            Next
        End Sub
#End Region

#Region "Block Replace"
        Public ReadOnly Property BlockReplaceManager As BlockReplaceManager
            Get
                ' When dynamic compilation is supported
                If (m_BlockReplaceManager Is Nothing) Then
                    m_BlockReplaceManager = GetBlockReplaceManager()
                    If (m_BlockReplaceManager IsNot Nothing) Then
                        m_BlockReplaceManager.InitializeData(Me)
                    End If
                End If

                Return m_BlockReplaceManager
            End Get
        End Property

        Protected Sub MergeToolboxWithExtensions(toolbox As Toolbox)
            For Each extension As PlatformExtension In GetPlatformExtensions()
                For Each toolboxToMerge In extension.DefaultToolboxExtensions
                    toolbox.Merge(toolboxToMerge)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Retrieves the block replace information in XML format - even if not present in the Knowledge base..
        ''' </summary>
        ''' <returns></returns>
        Protected Overridable Function GetPlatformSpecificBlockReplaceXml() As Stream
            Return Nothing
        End Function

        ''' <summary>
        ''' Each call builds a new manager that has not had InitializeData called on it. The
        ''' BlockReplaceManager property is the cached, initialized instance.
        ''' </summary>
        Public Function GetBlockReplaceManager() As BlockReplaceManager
            ' VB's Using accepts Nothing, which is what the base
            ' GetPlatformSpecificBlockReplaceXml returns. The stream is disposed when this method
            ' returns, so BlockReplaceManager must read it fully in its constructor.
            Using stream As Stream = GetPlatformSpecificBlockReplaceXml()
                ' Dynamic compilation is supported.
                Dim blockReplaceManager As BlockReplace.BlockReplaceManager = New BlockReplaceManager(stream)
                MergeBlockReplaceManagerWithExtensions(blockReplaceManager)
                Return blockReplaceManager
            End Using
        End Function

        Protected Sub MergeBlockReplaceManagerWithExtensions(manager As BlockReplaceManager)
            For Each extension As PlatformExtension In GetPlatformExtensions()
                If extension.BlockReplaceManager IsNot Nothing Then
                    manager.Merge(extension.BlockReplaceManager)
                End If
            Next
        End Sub
#End Region

#Region "Representation mapper"
        Public Overridable Sub InitializeEnumMemberRepresentationMapper(enumMemberRepresentationMapper As EnumMemberRepresentationMapper)
            For Each extension In GetPlatformExtensions()
                extension.InitializeEnumMemberRepresentationMapper(enumMemberRepresentationMapper)
            Next
        End Sub

        Public Overridable Sub InitializeVariableNameResolver(variableNameResolver As ObjectTypePropertyNameAliasCollection)
            For Each extension In GetPlatformExtensions()
                extension.InitializeVariableNameResolver(variableNameResolver)
            Next
        End Sub

        ''' <summary>
        ''' According to the platform (and version) a resource can be supported or not.
        ''' </summary>
        ''' <param name="resourceType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function IsResourceSupported(ByVal resourceType As Type) As Boolean
            Return (GetMaximumNumberOfResource(resourceType) > 0)
        End Function

        ''' <summary>
        ''' According to the platform (and version), the indexes available can be determined using this method.
        ''' This is primarily used in the Resource Manager alternative to device communication and also to determine
        ''' wich Indexes can be inserted by the user in the Object properties according to the platform and block.
        ''' </summary>
        ''' <param name="project">The current project... needed to determine the AI, AO, etc... that are already
        ''' in use in the object... (Otherwise marked as available)</param>
        ''' <param name="resourceType">File block to get the available indexes from.
        ''' </param>
        ''' <returns>A list of available indexes...</returns>
        ''' <remarks>Should the list be an empty list, it means that the File block is currently not supported
        ''' by this platform</remarks>
        Public Overridable Function GetAvailableResourceIndexes(ByVal project As Project, ByVal resourceType As Type) As List(Of Integer)
            Dim indexList As List(Of Integer) = New List(Of Integer)
            For Each availableResource As ResourceUsageInfo In GetAvailableResources(project, resourceType)
                indexList.Add(availableResource.Index)
            Next
            Return indexList
        End Function

        ''' <summary>
        ''' According to the platform (and version), the resources available can be determined using this method.
        ''' This is primarily used in the Resource Manager alternative to device communication and also to determine
        ''' wich resource can be inserted by the user in the Object properties according to the platform and block.
        ''' </summary>
        ''' <param name="project">The current project... needed to determine the AI, AO, etc... that are already
        ''' in use in the object... (Otherwise marked as available)</param>
        ''' <param name="resourceType">File block to get the available indexes from.
        ''' </param>
        ''' <returns>A list of available indexes...</returns>
        ''' <remarks>Should the list be an empty list, it means that the File block is currently not supported
        ''' by this platform</remarks>
        Public Overridable Function GetAvailableResources(ByVal project As Project, ByVal resourceType As Type) As List(Of ResourceUsageInfo)
            Dim resourceList As New List(Of ResourceUsageInfo)
            Dim currentResource As ResourceUsageInfo
            Dim minimumIndex As Integer = Int32.MinValue
            Dim maximumIndex As Integer = Int32.MaxValue

            ' If resource is dynamic, all resource are valid (-2147483648 to 2147483647)
            If ((GetResourceMode(resourceType) And ResourceMode.Dynamic) <> ResourceMode.Dynamic) Then
                minimumIndex = GetResourceMinimumIndex(resourceType)
                maximumIndex = GetResourceMaximumIndex(resourceType)
            End If

            ' Loop in the list of resource
            For Each currentResource In project.ResourceManager.GetResources(resourceType, True)
                ' Both bounds are inclusive.
                If ((currentResource.Index <= maximumIndex) AndAlso (currentResource.Index >= minimumIndex)) Then
                    ' Get the available status
                    If TypeOf (currentResource) Is ICustomAvailability Then
                        ' A resource with custom availability is listed only while Available is
                        ' True. All other resources in range are always listed.
                        If (DirectCast(currentResource, ICustomAvailability).Available = True) Then
                            resourceList.Add(currentResource)
                        End If
                    Else
                        resourceList.Add(currentResource)
                    End If
                End If
            Next

            Return resourceList
        End Function

        ''' <summary>
        ''' Returns the minimum index for the given File block
        ''' </summary>
        ''' <param name="resourceType">The type File block </param>
        ''' <returns>The minimum index the File block can have</returns>
        ''' <remarks>In most cases it returns 0, but in some case it can return 1, hence the method</remarks>
        Public Overridable Function GetResourceMinimumIndex(ByVal resourceType As Type) As Integer
            Return 0
        End Function

        ''' <summary>
        ''' Returns the maximum index for the given File block
        ''' </summary>
        ''' <param name="resourceType">The type File block </param>
        ''' <returns>The maximum index the File block can have</returns>
        Public Overridable Function GetResourceMaximumIndex(ByVal resourceType As Type) As Integer
            ' Max index = min + count - 1; for example, min 1 with 10 resources gives 10. Long
            ' arithmetic keeps min = Int32.MaxValue from overflowing, and the result is clamped to
            ' Int32.MaxValue. Only the upper end is clamped: with min = Int32.MinValue and a count
            ' of 0, CInt throws OverflowException.
            Dim index As Long = GetResourceMinimumIndex(resourceType)  ' Convert to long to avoid overflow should minimum index = maximum integer
            index += GetMaximumNumberOfResource(resourceType)
            index -= 1
            Return CInt(Math.Min(Int32.MaxValue, index))
        End Function

        Public Overridable Function CreateResource(ByVal resourceType As Type, ByVal index As Integer) As ResourceUsageInfo
            ' An unsupported type returns Nothing, while a supported type with an out-of-range
            ' index throws. resourceType needs a constructor taking one Integer.
            If (Not IsResourceSupported(resourceType)) Then
                Return Nothing
            End If
            ' Validate the index
            If ((index < GetResourceMinimumIndex(resourceType)) OrElse (index > GetResourceMaximumIndex(resourceType))) Then
                Throw New ArgumentOutOfRangeException(String.Format(My.Resources.Model_Strings.NeuronChipPlatform_CreateResource_InvalidIndex, index, resourceType))
            Else
                Return DirectCast(Activator.CreateInstance(resourceType, New Object() {index}), ResourceUsageInfo)
            End If
        End Function

        Public Overridable Function GetResourceMode(ByVal resourceType As Type) As ResourceMode
            ' Get the mode of the resource
            Dim resourceModeArray As Object() = resourceType.GetCustomAttributes(GetType(DefaultResourceModeAttribute), True)
            ' Default value
            If (resourceModeArray.Length = 0) Then
                ' Without a DefaultResourceModeAttribute, MultipleIndexesAndResources applies.
                ' Otherwise the first attribute found, including inherited ones, decides.
                Return ResourceMode.MultipleIndexesAndResources
            Else
                Return DirectCast(resourceModeArray(0), DefaultResourceModeAttribute).Mode
            End If
        End Function

        ''' <summary>
        ''' Returns a list containing the different types of resource supported by this platform
        ''' </summary>
        ''' <returns>A list of all supported empty_resource_types for this platform</returns>
        ''' <remarks>
        ''' The type of resource retrieved is the resource that is used in the GPL model. The graphical
        ''' representation is done with subclasses.
        ''' </remarks>
        Public Overridable Function GetAllResourceTypes() As List(Of Type)
            If (m_SupportedResourceTypes Is Nothing) Then
                ' There is no need to remove Types in System and RALNEZO.Gpl.Model because
                ' these should never be included in the user types anyway...

                ' Get the assembly of the concrete class. In some cases, the platform
                ' is in a separate assembly, so checking the assembly of the concrete
                ' class should be sufficient.
                Dim assemblies As New List(Of Type)(Me.GetType().Assembly.GetTypes())
                ' When the concrete platform lives in another assembly, the shared resource types
                ' in this assembly are scanned too.
                If Not Me.GetType().Assembly Is System.Reflection.Assembly.GetExecutingAssembly Then
                    ' The "abstract" resources are located in the current assembly...
                    assemblies.AddRange(System.Reflection.Assembly.GetExecutingAssembly.GetTypes)
                End If

                ' Get all Types that are subclass of the Resource class
                Dim resourceTypes As IEnumerable(Of Type) = From [type] In assemblies
                    Where (Not [type].IsAbstract) AndAlso _
                        [type].IsSubclassOf(GetType(ResourceUsageInfo)) AndAlso _
                        [type].IsDefined(GetType(PlatformResourceAttribute), True) AndAlso _
                        (DirectCast([type].GetCustomAttributes(GetType(PlatformResourceAttribute), True)(0), PlatformResourceAttribute).IsSupported(Me.GetType))
                    Select [type]

                m_SupportedResourceTypes = New List(Of Type)(resourceTypes)

                For Each extension In GetPlatformExtensions()
                    ' Extension resource types are appended without the attribute filter above and
                    ' without removing duplicates.
                    m_SupportedResourceTypes.AddRange(extension.SupportedResourceTypes)
                Next

            End If
            ' A copy is returned so callers cannot change the cached list.
            Return New List(Of Type)(m_SupportedResourceTypes)
        End Function

#End Region
        Public Overridable Function CreateAutoIncrementHelper(project As Project) As Braretix.Gpl.Model.CodeLibrary.AutoIncrementHelper
            Return New CodeLibrary.BasicAutoIncrementHelper(project)
        End Function


        Public Overridable Function GetNumericValuesRange() As Range
            Return New Range(Single.MinValue, Single.MaxValue)
        End Function

        Public Overridable Function ValidateValue(value As Int32) As Int32
            ' The Int32 and Single overloads both route through the Double overload. An override
            ' of the Double version therefore controls all three, and the Int32 result is
            ' converted back with CInt rounding.
            Return ValidateValue(CDbl(value))
        End Function

        Public Overridable Function ValidateValue(value As Double) As Double
            Return value
        End Function

        Public Overridable Function ValidateValue(value As Single) As Single
            Return ValidateValue(CDbl(value))
        End Function

        Public Overridable Sub SetupDeviceForGpl()
        End Sub

        Public Overridable Function IsDeviceReadyForGpl() As Boolean
            Return True
        End Function


        Protected Shared Sub ChangeDeviceModelId(device As IDevice, id As String)
            Dim infoService As IDatabaseDeviceInformationService
            infoService = device.GetService(Of IDatabaseDeviceInformationService)()

            ' A device without this service leaves the model id unchanged and gives no error.
            If (infoService IsNot Nothing) Then infoService.ChangeModelId(id)
        End Sub

        Public Overridable Function CheckBackupSize() As Boolean
            Return True
        End Function

        Public Overridable Function ImportProjectFromDevice() As Project
            ' Checks run in this order: commissioned, then online, then set up for GPL. The first
            ' failure throws.
            If (Not Device.IsEnabledForCommunication) Then Throw New InvalidConditionException(My.Resources.Model_Strings.General_DeviceMustBeCommissionned, My.Resources.Model_Strings.General_DeviceNotCommissionned)
            If (Not DeviceIsOnline) Then Throw New InvalidConditionException(My.Resources.Model_Strings.General_DeviceMustBeOnline, My.Resources.Model_Strings.General_DeviceOffline)
            If (Not IsDeviceReadyForGpl()) Then Throw New DeviceNoInitialSetupException(My.Resources.Model_Strings.General_DeviceNeedUpgrade)

            ' A failed size check returns Nothing without throwing or logging.
            If (Not CheckBackupSize()) Then Return Nothing

            Dim project As Project = Nothing

            Try
                Dim data As Byte() = Nothing

                ' Read the data from the device
                data = ReadProjectDataFromDeviceBackup()

                ' Null or empty data gives Nothing, not an error. The base
                ' ReadProjectDataFromDeviceBackup returns an empty array, so the base platform
                ' never imports anything.
                If (data Is Nothing OrElse data.Length = 0) Then Return Nothing

                ' Read the data from the nciebackup File block
                NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPlatform_ImportFromDevice_Decompressing)

                Using memoryStream As MemoryStream = New MemoryStream()
                    ' The memory stream must have the same size as the returned data
                    memoryStream.Write(data, 0, data.Length)
                    memoryStream.Seek(0, SeekOrigin.Begin)
                    project = Project.FromStreamAndResolve(memoryStream, Me)
                End Using

                NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPlatform_ImportFromDevice_Succeeded)
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipPlatform_ImportFromDevice_Failed)
                Throw
            End Try

            Return project
        End Function

        Public Overridable Sub ExportProjectToDevice(ByVal project As Project)
            ExportProjectToDevice(project, False)
        End Sub

        Public Overridable Sub ExportProjectToDevice(project As Project, includeExternalAssemblies As Boolean)
            If (Not Device.IsEnabledForCommunication) Then Throw New InvalidConditionException(My.Resources.Model_Strings.General_DeviceMustBeCommissionned, My.Resources.Model_Strings.General_DeviceNotCommissionned)
            If (Not DeviceIsOnline) Then Throw New InvalidConditionException(My.Resources.Model_Strings.General_DeviceMustBeOnline, My.Resources.Model_Strings.General_DeviceOffline)
            If (Not IsDeviceReadyForGpl()) Then Throw New DeviceNoInitialSetupException(My.Resources.Model_Strings.General_DeviceNeedUpgrade)

            NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPlatform_ExportProjectToDevice_Compressing)

            Try
                Using memoryStream As New MemoryStream()
                    'saves the project in a buffer
                    project.SaveToStream(memoryStream, False)

                    'set the Capacity of the stream to the length of the stream
                    'minimize the memory allocated during the loading of the data.
                    memoryStream.Capacity = CInt(memoryStream.Length)

                    'the GetBuffer for memoryStream (MemoryStream) returns the
                    'underlying data for the stream
                    Dim data() As Byte = memoryStream.GetBuffer

                    'Make sure the file is not too large for the backup
                    Dim maximumSizeInDevice As Integer = GetDeviceBackupMaximumSize()
                    ' The base GetDeviceBackupMaximumSize is Int32.MaxValue, so only overriding
                    ' platforms ever reject on size here.
                    If (data.Length > maximumSizeInDevice) Then
                        Throw New InvalidConditionException( _
                            String.Format(My.Resources.Model_Strings.NeuronChipPlatform_ExportProjectToDevice_FileTooLarge, _
                            vbNewLine, data.Length, maximumSizeInDevice), _
                            My.Resources.Model_Strings.General_NotEnoughMemory)
                    End If

                    'writes the data packet to the appropriate Network Variable
                    NLog.LogManager.GetLogger("PlatformTraceSource").Info(String.Format(My.Resources.Model_Strings.NeuronChipPlatform_ExportProjectToDevice_WritingInfo, data.Length))
                    WriteProjectDataToDeviceBackup(project, data)
                End Using

                NLog.LogManager.GetLogger("PlatformTraceSource").Info(My.Resources.Model_Strings.NeuronChipPlatform_ExportProjectToDevice_Succeeded)
            Catch ex As Exception
                NLog.LogManager.GetLogger("PlatformTraceSource").Error(My.Resources.Model_Strings.NeuronChipPlatform_ExportProjectToDevice_Failed)
                Throw
            End Try
        End Sub

        Protected Overridable Function GetDeviceBackupMaximumSize() As Integer
            Return Int32.MaxValue
        End Function

        Protected Overridable Sub WriteProjectDataToDeviceBackup(ByVal project As Project, ByVal data() As Byte)
        End Sub

        Protected Overridable Function ReadProjectDataFromDeviceBackup() As Byte()
            Return New Byte() {}
        End Function

        ''' <summary>
        ''' Extracts a project from the website.
        ''' </summary>
        ''' <returns>The project that was extracted by the platform.</returns>
        ''' <remarks>Might be overridden if the platform works on other behavior than project files such as
        ''' database.</remarks>
        Public Overridable Function GetProjectFromServer() As Project
            Return ReadProjectFromData(ReadProjectDataFromServer())
        End Function

        Protected Function ReadProjectFromData(ByVal buffer() As Byte) As Project
            Dim project As Project

            ' A buffer of 0 or 1 bytes counts as "no data" and falls back to the default project.
            ' The base ReadProjectDataFromServer returns Nothing, so the base GetProjectFromServer
            ' always yields the default project, which may itself be Nothing.
            If (buffer IsNot Nothing AndAlso buffer.Length > 1) Then
                Using memoryStream As New MemoryStream
                    memoryStream.Write(buffer, 0, buffer.Length)
                    memoryStream.Seek(0, SeekOrigin.Begin)
                    project = Project.FromStreamAndResolve(memoryStream, Me)
                End Using
            Else
                project = GetDefaultProject()
            End If


            Return project
        End Function

        Protected Overridable Function ReadProjectDataFromServer() As Byte()
            Return Nothing
        End Function

        Protected Overridable Function GetDefaultProject() As Project
            Dim filename As String = GetDefaultProjectFilename()

            If (Not String.IsNullOrEmpty(filename)) Then
                Dim project As Project = Project.FromFile(filename)
                project.NotifyProjectChanged()
                Return project
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns the filename of the default project for this platform, if any.
        ''' </summary>
        ''' <returns>The filename or an empty string if there is no file. May return String.Empty or Nothing.</returns>
        Protected Overridable Function GetDefaultProjectFilename() As String
            Return String.Empty
        End Function

        Public Overridable Function SaveProject(value As Project, returnProjectCopy As Boolean) As Gpl.Model.Project
            Return SaveProject(value, returnProjectCopy, True)
        End Function

        Public Overridable Function SaveProject(value As Project, returnProjectCopy As Boolean, savingProject As Boolean) As Gpl.Model.Project
            Dim newProject As Project = Nothing
            Using memoryStream As New MemoryStream
                ' The changed flag is read before SaveToStream, so that a failed save can flag the
                ' project as changed again in the Catch below.
                Dim hasChanged As Boolean = value.HasChanged

                'save the project to a stream
                Try
                    value.SaveToStream(memoryStream, savingProject, False)

                    'Set the Capacity of the stream to the length of the stream.
                    memoryStream.Capacity = CInt(memoryStream.Length)

                    'The GetBuffer for memoryStream (MemoryStream) returns the
                    'underlying data for the stream.
                    Dim data() As Byte = memoryStream.GetBuffer

                    'Perform an auto-backup on the file system.
                    WriteProjectAutoBackup(data)

                    'write the data to the network variable
                    WriteProjectDataToServer(data)
                Catch ex As Exception
                    If hasChanged Then
                        value.NotifyProjectChanged()
                    End If
                    ' When the device is offline, OnErrorWhileSavingProject throws its own
                    ' exception wrapping ex, and the Throw below is never reached. Otherwise the
                    ' original exception is rethrown with its stack.
                    OnErrorWhileSavingProject(ex)
                    Throw
                End Try

                If returnProjectCopy Then
                    'return data from file
                    memoryStream.Seek(0, SeekOrigin.Begin)
                    ' The copy is read back from the same bytes that were just saved. Its
                    ' subscription managers are turned off, and it is tied to this platform.
                    newProject = Project.FromStream(memoryStream)
                    newProject.VariableManager.SubscriptionManagersEnabled = False
                    ' Set the devicePlatform in the New Project
                    newProject.SetDevicePlatform(Me)
                End If

            End Using

            'only save internal points if they are present in the referenced link
            SaveInternalPoints(If(newProject IsNot Nothing, newProject, value))
            SaveToolboxReferences(If(newProject IsNot Nothing, newProject, value))

            Return newProject
        End Function

        Protected Overridable Sub OnErrorWhileSavingProject(ex As System.Exception)
            If (Not DeviceIsOnline) Then
                Throw New Exception("The device is presently offline and the project cannot be saved.", ex)
            End If
        End Sub

        Protected Overridable Sub WriteProjectAutoBackup(projectData As Byte())
            ' Auto backup the project to file system
            Dim section As PlatformConfigurationSection
            section = ConfigurationTools.GetSection(Of PlatformConfigurationSection)()

            ' The project auto backup can be turned off in options
            If (section Is Nothing OrElse section.AutoBackupProjectEnabled) Then
                Dim path As String = GeneralSettings.ApplicationDocumentsFolderPath
                path = IO.Path.Combine(path, "AutoBackups")  ' Subfolder added to /documents/braretix_GPL_HVAC_model/
                ' Both kinds of path separator become "¤" so that ReplaceInvalidFilenameChars
                ' keeps them. They are turned back into "\" below, so each segment of the device
                ' path becomes a subfolder under AutoBackups. For example, "Net/Site/Ctrl/"
                ' becomes "Net\Site\Ctrl". A literal "¤" in the device path also becomes a folder
                ' break. The DirectCast is outside the Try, so a device that is not an
                ' INetworkObject fails the whole save.
                Dim autoBackupFilename As String = DirectCast(Device, INetworkObject).Path.Replace("\", "¤").Replace("/", "¤").TrimEnd("¤"c) ' Filename of the autobackup
                autoBackupFilename = Braretix.Shared.Tools.FileSystem.ReplaceInvalidFilenameChars(autoBackupFilename, "_"c)
                autoBackupFilename = autoBackupFilename.Replace("¤", "\")
                path = IO.Path.Combine(path, autoBackupFilename)
                ' The extension is appended rather than swapped, so dots in the device name are
                ' kept. Each device has one backup file, which every save overwrites.
                path = path & Braretix.Gpl.Info.Odm.OdmInfo.ProjectSaveExtension
                Try
                    If (Not IO.Directory.Exists(IO.Path.GetDirectoryName(path))) Then
                        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
                    End If
                    IO.File.WriteAllBytes(path, projectData)
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                End Try
            End If
        End Sub

        Protected Overridable Sub WriteProjectDataToServer(data As Byte())
        End Sub

        Public Overridable Function SaveExternalProjectFiles(project As Project) As List(Of ZipEntry)
            Dim entries As New List(Of ZipEntry)

            Dim doc As XmlDocument
            Dim memoryStream As MemoryStream

            doc = New XmlDocument()
            memoryStream = New MemoryStream()
            ' One XmlDocument is reused; LoadXml replaces its whole content. Each entry gets its
            ' own stream, which the entry then owns.
            doc.LoadXml(project.ResourceManager.Favorites.ToXml())
            doc.Save(memoryStream)
            entries.Add(New ZipEntry("Info\Favorites.xml", memoryStream))

            memoryStream = New MemoryStream()
            doc.LoadXml(project.Properties.ToXml(project))
            doc.Save(memoryStream)
            entries.Add(New ZipEntry("Info\ProjectInfo.xml", memoryStream))

            Return entries
        End Function


        Protected Overridable Sub SaveInternalPoints(project As Gpl.Model.Project)
            ' Does nothing by default
        End Sub


        Protected Overridable Sub SaveToolboxReferences(project As Project)
            Try
                Dim referenceDoc As XmlDocument = GetReferencesXmlDocument()


                For Each extensionAssembly In project.ExternalAssemblies
                    Dim ext As New ExtensionReference(extensionAssembly.Location)

                    ' Get the current information of the toolbox
                    Dim currentReferenceNode As XmlNode = referenceDoc.DocumentElement.SelectSingleNode("//Reference[@name='" & ext.Name & "']")

                    ' IsOutOfDate must run before the node is created or filled by
                    ' SetReferenceInfo, or the reference would always look current. For a new
                    ' reference it receives Nothing.
                    Dim fileUpdateNeeded = ext.IsOutOfDate(currentReferenceNode)

                    If currentReferenceNode Is Nothing Then
                        ' New references are appended under the root element.
                        currentReferenceNode = referenceDoc.DocumentElement.AppendChild(referenceDoc.DocumentElement.OwnerDocument.CreateElement("Reference"))
                    End If

                    ext.SetReferenceInfo(currentReferenceNode)

                    If fileUpdateNeeded Then
                        ' The information of the toolbox must be updated
                        SaveReferenceFile(ext)
                    End If

                Next

                'Write the XML reference document.
                SaveReferenceInformationDocument(referenceDoc)
            Catch ex As Exception
                ErrorManager.LogError(ex)
            End Try
        End Sub

        Public Overridable Function GetReferencesXmlDocument() As XmlDocument
            Dim doc As New XmlDocument
            ' Overrides must return a document with a root element; SaveToolboxReferences appends
            ' "Reference" nodes under DocumentElement.
            doc.AppendChild(doc.CreateElement("References"))

            Return doc
        End Function

        Protected Overridable Sub SaveReferenceFile(reference As ExtensionReference)
        End Sub

        Protected Overridable Sub SaveReferenceInformationDocument(referenceDocument As XmlDocument)
        End Sub

        Public Overridable Function GetReferenceFileData(reference As ExtensionReferenceBase) As Byte()
            Return New Byte() {}
        End Function

        Public Event DeviceConnectionStateChanged(sender As Object, e As EventArgs)

        Private Delegate Sub DeviceConnectionStateChangedCallback(e As EventArgs)

        Protected Overridable Sub OnDeviceConnectionStateChanged(e As EventArgs)
            If (SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired) Then
                ' BeginInvoke re-enters this method asynchronously on the synchronizing thread,
                ' where the event is then raised. Handlers may therefore run after the WorkOffline
                ' setter has already returned.
                SynchronizingObject.BeginInvoke(New DeviceConnectionStateChangedCallback(AddressOf OnDeviceConnectionStateChanged), New Object() {e})
            Else
                RaiseEvent DeviceConnectionStateChanged(Me, e)
            End If
        End Sub

        Public Overridable Function GetNumericValueDisplayString(value As Double) As String
            If Double.IsNaN(value) Then
                Return "null"
            Else
                ' Math.Round returns a Double that is converted to text with the current culture.
                ' For example, 1.234567 gives "1.2346". NaN is shown as "null".
                Return Math.Round(value, 4)
            End If
        End Function

        Public Sub RefreshDeviceVersion()
            Try
                m_DeviceVersion = ReadVersionFromDevice()
            Catch ex As Exception
                ' A failed read is logged and not thrown. The version goes back to unknown so that
                ' DeviceVersion retries it later.
                ErrorManager.LogError(ex)
                m_DeviceVersion = Nothing
            End Try
        End Sub

        Protected MustOverride Function ReadVersionFromDevice() As Version

        Public Overridable Function GetEnumerationManagers(project As Project) As List(Of CustomEnumerations.IEnumerationManager)
            Dim managers As New List(Of CustomEnumerations.IEnumerationManager)
            'in the case of lonmark custom enums, NL still requires to have a project open in order to create an enumerated constant
            If project IsNot Nothing Then
                managers.Add(project.CustomEnumerations)
            End If
            ' Managers are listed project first, then general, then the Drf scope.
            managers.Add(CustomEnumerations.GeneralEnumerationManager.Instance)

            'adds the LonMark scoped enumerations...
            managers.Add(CustomEnumerations.Lon.DrfEnumerationManager.Instance)
            Return managers
        End Function

        Protected Overridable Sub RegisterReferenceAnalysisHandlers(analyzer As ReferenceAnalyzer)

            ' The common handlers are registered before those of the extensions.
            analyzer.RegisterAnalysisHandler(New CommonResourceOnBlockReferenceAnalysisHandler)
            analyzer.RegisterAnalysisHandler(New CommonGenericBlockReferenceAnalysisHandler)

            Dim extensions = GetPlatformExtensions()

            For Each extension In extensions
                extension.RegisterReferenceAnalysisHandlers(analyzer)
            Next

        End Sub

        Public Function GetReferenceAnalyzer(project As Project, list As IEnumerable) As ReferenceAnalyzer
            Dim items As New List(Of IReferenceable)
            For Each item In list
                ' Items that are not IReferenceable are dropped without notice.
                If TypeOf (item) Is IReferenceable Then
                    items.Add(item)
                End If
            Next

            Dim analyzer As New ReferenceAnalyzer(project, items)
            RegisterReferenceAnalysisHandlers(analyzer)

            Return analyzer
        End Function

        Public Overridable Sub ValidateResourcesRenumbering(renumberingInfo As ResourceRenumberInfoColllection)

        End Sub

        Public Overridable Function GetOverriddenResources(resourceManager As ResourceManager) As List(Of ResourceUsageInfo)
            Return New List(Of ResourceUsageInfo)
        End Function

#Region "Requirements support"

        Public ReadOnly Property DeviceRequirementManager As DeviceRequirementManager
            Get
                ' The base factory returns Nothing, and Nothing is not cached. The manager that
                ' was created is disposed in InternalDispose.
                If (m_DeviceRequirementManager Is Nothing) Then
                    m_DeviceRequirementManager = CreateDeviceRequirementManager()
                End If
                Return m_DeviceRequirementManager
            End Get
        End Property

        Protected Overridable Function CreateDeviceRequirementManager() As DeviceRequirementManager
            Return Nothing
        End Function

#End Region

    End Class
End Namespace
