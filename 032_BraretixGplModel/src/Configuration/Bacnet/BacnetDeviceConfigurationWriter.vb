Imports System.Threading
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Bacnet.Services

Namespace Configuration.Bacnet
''' <summary>
''' Offers methods to write device configurations.
''' </summary>
Public Class BacnetDeviceConfigurationWriter

    ''' <summary>
    ''' The platform.
    ''' </summary>
    Public ReadOnly Property Platform As Platform
        Get
            Return m_Platform
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so that OnPlatformDisposing is hooked to the platform's Disposing event.
    ''' </summary>
    Private WithEvents m_Platform As Platform

    ''' <summary>
    ''' The logic that manages file segmentation.
    ''' </summary>
    Private ReadOnly m_WriteFileHelper As BacnetDeviceFileWriteSegmentationHelper

    ''' <summary>
    ''' Tracks device reachability.
    ''' </summary>
    Private WithEvents m_DeviceReachabilityTracker As BacnetDeviceReachabilityTracker

    ''' <summary>
    ''' The helper to check processing types.
    ''' </summary>
    Private ReadOnly m_ConfigurationProcessingTypeChecker As BacnetDeviceConfigurationProcessingTypeChecker

    ''' <summary>
    '''  The helper that manages asynchronous configuration issues.
    ''' </summary>
    Private ReadOnly m_AsyncConfigurationHelper As BacnetDeviceAsyncConfigurationHelper

    ''' <summary>
    ''' The object list rebuilder.
    ''' </summary>
    Private ReadOnly m_ObjectListRebuilder As BacnetDeviceObjectListRebuilder

    ''' <summary>
    '''  Gets whether the device configuration is processed asynchronously.
    ''' </summary>
    Public ReadOnly Property IsConfigurationProcessedAsynchronously As Boolean
        Get
            ' The first read per device may probe the device over the network. Later reads come
            ' from the checker's cache until reachability is lost.
            Return m_AsyncConfigurationHelper.IsConfigurationProcessedAsynchronously(Platform.Device)
        End Get
    End Property

    ''' <summary>
    '''  The rebuilder that manages object lists.
    ''' </summary>
    Private ReadOnly Property ObjectListRebuilder As BacnetDeviceObjectListRebuilder
        Get
            Return m_ObjectListRebuilder
        End Get
    End Property

    ''' <summary>
    '''  Returns the helper used for asynchronous configuration processing.
    ''' </summary>
    Public ReadOnly Property AsyncConfigurationHelper As BacnetDeviceAsyncConfigurationHelper
        Get
            Return m_AsyncConfigurationHelper
        End Get
    End Property

    Public ReadOnly Property WriteFileHelper As BacnetDeviceFileWriteSegmentationHelper
        Get
            Return m_WriteFileHelper
        End Get
    End Property

    ''' <summary>
    ''' Platform and its Device must be set. The checker created here is shared with the async
    ''' helper, so its cache belongs to this writer alone and is the one
    ''' OnDeviceReachabilityStateChanged clears.
    ''' </summary>
    Public Sub New(ByVal platform As Platform)
        m_Platform = platform

        m_WriteFileHelper = New BacnetDeviceFileWriteSegmentationHelper(platform.Device)
        m_ConfigurationProcessingTypeChecker = New BacnetDeviceConfigurationProcessingTypeChecker()
        m_AsyncConfigurationHelper = New BacnetDeviceAsyncConfigurationHelper(m_ConfigurationProcessingTypeChecker)
        m_ObjectListRebuilder = New BacnetDeviceObjectListRebuilder(platform)

        ' Assigning the WithEvents field hooks OnDeviceReachabilityStateChanged.
        m_DeviceReachabilityTracker = New BacnetDeviceReachabilityTracker(Me.Platform.Device, True)
    End Sub

    ''' <summary>
    ''' Writes data to a file.
    ''' </summary>
    ''' <param name="fileId"> The ID of the file.</param>
    ''' <param name="startPosition"> The file position where to start writing the data.</param>
    ''' <param name="streamAccess"> Whether to use stream access (position is a byte index) or record access (position is a record index).</param>
    ''' <param name="data"> The raw binary data.</param>
    Public Sub WriteFile(ByVal fileId As Integer, ByVal startPosition As Integer, ByVal streamAccess As Boolean, ByVal data As Byte())
        ' The file is resolved by instance ID. startPosition counts bytes or records depending on
        ' streamAccess.
        Dim file = Platform.Device.GetService(Of IBacnetService)().GetObject(Of DeviceFile)(fileId)
        WriteFile(file, startPosition, streamAccess, data)
    End Sub

    Public Sub WriteFile(ByVal file As DeviceFile, ByVal startPosition As Integer, ByVal streamAccess As Boolean, ByVal data As Byte())
        ' Writes through this writer are serialized, and the background object list rebuild stays
        ' suspended across all segments of one write. Finally keeps each Suspend paired with a
        ' Resume even when a segment write throws.
        SyncLock Me
            ObjectListRebuilder.SuspendAsyncRebuild()
            Try
                WriteFileHelper.WriteFile(file, startPosition, streamAccess, data)
            Finally
                ObjectListRebuilder.ResumeAsyncRebuild()
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    '''  Rebuilds the device object list asynchronously.
    ''' </summary>
    Public Function RebuildObjectListAsync() As System.Threading.Tasks.Task
        Return ObjectListRebuilder.RebuildAsync()
    End Function

    ''' <summary>
    '''  Rebuilds the device object list, waiting for asynchronous configuration processing to complete before returning.
    ''' </summary>
    Public Function RebuildObjectList() As Boolean
        Return ObjectListRebuilder.Rebuild()
    End Function

    Public Function RebuildObjectList(ByVal configurationProcessingTimeout As TimeSpan) As Boolean
        Return ObjectListRebuilder.Rebuild(configurationProcessingTimeout)
    End Function

    ''' <summary>
    '''  Waits until the device is done processing the asynchronous configuration. This does nothing if the device isn't configured to process the configuration asynchronously.
    ''' </summary>
    Public Function WaitForConfigurationToBeProcessed() As Boolean
        Return m_AsyncConfigurationHelper.WaitForConfigurationToBeProcessed(Platform.Device)
    End Function

    Public Function WaitForConfigurationToBeProcessed(ByVal timeout As TimeSpan) As Boolean
        Return m_AsyncConfigurationHelper.WaitForConfigurationToBeProcessed(Platform.Device, timeout)
    End Function

    Public Function IsBusyProcessingConfiguration() As Boolean
        Return m_AsyncConfigurationHelper.IsBusyProcessingConfiguration(Platform.Device)
    End Function

    Private Sub OnPlatformDisposing(sender As Object, e As EventArgs) Handles m_Platform.Disposing
        ' The field is copied first because setting it to Nothing detaches the event handler;
        ' disposal then goes through the local copy.
        Dim reachabilityTracker = m_DeviceReachabilityTracker
        m_DeviceReachabilityTracker = Nothing ' Unmonitor (triggers disposal)
        reachabilityTracker.Dispose()
    End Sub

    ''' <summary>
    ''' Handles changes of the device reachability.
    ''' </summary>
    Private Sub OnDeviceReachabilityStateChanged(sender As Object, e As DeviceReachabilityStateChangedEventArgs) Handles m_DeviceReachabilityTracker.ReachabilityStateChanged
        ' Losing reachability is treated as a possible reset. Both cached answers are dropped, so
        ' the next use probes the processing type and reads the product revision again.
        If Not e.IsReachable Then
            ' Flush cache on reset
            m_ConfigurationProcessingTypeChecker?.ForgetDeviceConfigurationProcessingType(Platform.Device)
            ' Flush segmentation requirement cache as well
            m_WriteFileHelper.ForgetSegmentationRequirement()
        End If
    End Sub

End Class
End Namespace
