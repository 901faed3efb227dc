' Holds the outcome of a firmware upgrade for one device: which device and path it concerns, a
' status with description and extra text, start and end times, the versions before and after, and
' whether a reboot is needed. The constructor fixes the identity and start time; every other value
' stays at its default until callers assign it through the plain get/set properties, none of which
' checks its input.
Imports Braretix.Network.Data
Imports System.ComponentModel

Namespace UIPlatforms.Bacnet.FirmwareUpgrade

  Public Class UpgradeFirmwareResults

    Private m_Device As IDevice
    Private m_StatusDescription As String
    Private m_AdditionnalInfo As String
    Private m_DeviceStatus As UpgradeStatus
    Private m_DeviceName As String
    Private m_DevicePath As String
    Private m_DateTimeStarted As Date
    ''' <summary>
    ''' Keeps the default Date value (year 1) until assigned, which sorts before any real start
    ''' time.
    ''' </summary>
    Private m_DateTimeEnded As Date
    ''' <summary>
    ''' Both versions are Nothing until assigned, so readers must handle a missing value.
    ''' </summary>
    Private m_PreviousVersion As Version
    Private m_AfterUpgradeVersion As Version
    Private m_NeedReboot As Boolean = False

    ''' <summary>
    ''' Only the device, path, name and start time are set here; status, descriptions, end time and
    ''' versions are left at their defaults.
    ''' </summary>
    Public Sub New(device As IDevice, devicePath As String, deviceName As String, DateTimeStarted As Date)
      m_Device = device
      m_DevicePath = devicePath
      m_DeviceName = deviceName
      m_DateTimeStarted = DateTimeStarted
    End Sub

    Public Property Device As IDevice
      Get
        Return m_Device
      End Get
      Set(value As IDevice)
        m_Device = value
      End Set
    End Property

    Public Property StatusDescription As String
      Get
        Return m_StatusDescription
      End Get
      Set(value As String)
        m_StatusDescription = value
      End Set
    End Property

    Public Property DeviceName As String
      Get
        Return m_DeviceName
      End Get
      Set(value As String)
        m_DeviceName = value
      End Set
    End Property

    Public Property DeviceStatus As UpgradeStatus
      Get
        Return m_DeviceStatus
      End Get
      Set(value As UpgradeStatus)
        m_DeviceStatus = value
      End Set
    End Property

    Public Property AdditionnalInfo As String
      Get
        Return m_AdditionnalInfo
      End Get
      Set(value As String)
        m_AdditionnalInfo = value
      End Set
    End Property

    Public Property DevicePath As String
      Get
        Return m_DevicePath
      End Get
      Set(value As String)
        m_DevicePath = value
      End Set
    End Property

    Public Property DateTimeStarted As Date
      Get
        Return m_DateTimeStarted
      End Get
      Set(value As Date)
        m_DateTimeStarted = value
      End Set
    End Property

    Public Property DateTimeEnded As Date
      Get
        Return m_DateTimeEnded
      End Get
      Set(value As Date)
        m_DateTimeEnded = value
      End Set
    End Property

    Public Property PreviousVersion As Version
      Get
        Return m_PreviousVersion
      End Get
      Set(value As Version)
        m_PreviousVersion = value
      End Set
    End Property

    Public Property AfterUpgradeVersion As Version
      Get
        Return m_AfterUpgradeVersion
      End Get
      Set(value As Version)
        m_AfterUpgradeVersion = value
      End Set
    End Property

    ''' <summary>
    ''' The attribute only tells designers and serializers the default; the actual starting False
    ''' comes from the initializer on m_NeedReboot.
    ''' </summary>
    <DefaultValue(False)>
    Public Property NeedReboot As Boolean
      Get
        Return m_NeedReboot
      End Get
      Set(value As Boolean)
        m_NeedReboot = value
      End Set
    End Property

  End Class

End Namespace
