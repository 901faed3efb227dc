' Defines the "Platforms/Common" configuration section. Each property reads and writes the base
' indexer using one of the shared ConfigurationProperty descriptors declared at the end of the
' class. Those descriptors supply the stored attribute names and the defaults returned when a
' value is absent: 15000, True, 60 and True. The device-model collection has no default and is
' instead created on first access.
Imports System.Configuration
Imports Braretix.Shared.Configuration

Namespace Platforms

<ConfigurationSectionNameAttribute("Platforms/Common")>
Public Class PlatformConfigurationSection
    Inherits WritableSection

    ''' <summary>
    ''' Returns the descriptor default of 15000 when the attribute is missing; CInt converts the
    ''' stored object back to Integer.
    ''' </summary>
    <ConfigurationProperty("deviceStateRefreshThrottleInterval")>
    Public Property DeviceStateRefreshThrottleInterval() As Integer
        Get
            Return CInt(Me(_DeviceStateRefreshThrottleInterval))
        End Get
        Set(ByVal value As Integer)
            Me(_DeviceStateRefreshThrottleInterval) = value
        End Set
    End Property
    <ConfigurationProperty("autoRefreshDeviceState")>
    Public Property AutoRefreshDeviceState() As Boolean
        Get
            Return CBool(Me(_AutoRefreshDeviceState))
        End Get
        Set(ByVal value As Boolean)
            Me(_AutoRefreshDeviceState) = value
        End Set
    End Property


    ''' <summary>
    ''' Defaults to 60 through its descriptor. The setter uses the implicit Value parameter.
    ''' </summary>
    <ConfigurationProperty("maxFwUpgradeValidationTime")>
    Public Property MaxFwUpgradeValidationTime() As Integer
        Get
            Return CInt(Me(_MaxFwUpgradeValidationTime))
        End Get
        Set
            Me(_MaxFwUpgradeValidationTime) = Value
        End Set
    End Property

    <ConfigurationProperty("CompatibleDeviceModels")>
    Public ReadOnly Property CompatibleDeviceModels() As GenericElementCollection(Of String)
        Get
            ' When no collection is stored, an empty one is created and stored back. Later calls
            ' then get the same instance, so items added to it stay in the section.
            Dim collection As GenericElementCollection(Of String) = CType(Me(_CompatibleDeviceModels), GenericElementCollection(Of String))
            If collection Is Nothing Then
                collection = New GenericElementCollection(Of String)()
                Me(_CompatibleDeviceModels) = collection
            End If
            Return collection
        End Get
    End Property

    <ConfigurationProperty("autoBackupProjectEnabled")>
    Public Property AutoBackupProjectEnabled() As Boolean
        Get
            Return CBool(Me(_AutoBackupProjectEnabled))
        End Get
        Set
            Me(_AutoBackupProjectEnabled) = Value
        End Set
    End Property

    ''' <summary>
    ''' The names here must match the ConfigurationProperty attribute names on the properties above.
    ''' Because the descriptors are Shared, every instance of the section uses the same definitions.
    ''' </summary>
    Private Shared _DeviceStateRefreshThrottleInterval As New ConfigurationProperty("deviceStateRefreshThrottleInterval", GetType(Integer), 15000)
    Private Shared _AutoRefreshDeviceState As New ConfigurationProperty("autoRefreshDeviceState", GetType(Boolean), True)
    Private Shared _MaxFwUpgradeValidationTime As New ConfigurationProperty("maxFwUpgradeValidationTime", GetType(Integer), 60)
    Private Shared _CompatibleDeviceModels As New ConfigurationProperty("CompatibleDeviceModels", GetType(GenericElementCollection(Of String)))
    Private Shared _AutoBackupProjectEnabled As New ConfigurationProperty("autoBackupProjectEnabled", GetType(Boolean), True)
End Class

End Namespace
