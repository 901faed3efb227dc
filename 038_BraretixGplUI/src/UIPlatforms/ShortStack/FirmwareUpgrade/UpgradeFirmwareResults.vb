' Holds the outcome of one device's firmware upgrade. The constructor fixes the device, its path,
' its name and the start time, and every other property is set later through its setter. Report
' shows path, status and description in its grid and passes the whole object to the details
' dialog, while UpgradeFirmwareWizardData writes every field to a CSV line.
Imports Braretix.Network.Data

Namespace UIPlatforms.ShortStack.FirmwareUpgrade

    ' UpgradeFirmwareResults contient les résultats de la mise à jour du firmware d'un device
    Public Class UpgradeFirmwareResults
        Private m_Device As IDevice
        Private m_StatusDescription As String
        Private m_AdditionnalInfo As String
        Private m_DeviceStatus As UpgradeStatus
        Private m_DeviceName As String
        Private m_DevicePath As String
        Private m_DateTimeStarted As DateTime

        ''' <summary>
        ''' If never assigned this stays DateTime.MinValue, and the CSV export still subtracts the
        ''' start time from it for the elapsed column.
        ''' </summary>
        Private m_DateTimeEnded As DateTime
        ''' <summary>
        ''' Nothing means the version is unknown; the CSV export then writes "N/A", and
        ''' AfterUpgradeVersion is handled the same way.
        ''' </summary>
        Private m_PreviousVersion As Version
        Private m_AfterUpgradeVersion As Version

        ''' <summary>
        ''' False until a setter changes it.
        ''' </summary>
        Private m_NeedReboot As Boolean = False


        Public Property Device() As IDevice
            Get
                Return m_Device
            End Get
            Set(ByVal value As IDevice)
                m_Device = value
            End Set
        End Property

        Public Property StatusDescription() As String
            Get
                Return m_StatusDescription
            End Get
            Set(ByVal value As String)
                m_StatusDescription = value
            End Set
        End Property

        Public Property DeviceName As String
            Get
                Return m_DeviceName
            End Get
            Set(ByVal value As String)
                m_DeviceName = value
            End Set
        End Property

        Public Property DeviceStatus As UpgradeStatus
            Get
                Return m_DeviceStatus
            End Get
            Set(ByVal value As UpgradeStatus)
                m_DeviceStatus = value
            End Set
        End Property


        Public Property AdditionnalInfo As String
            Get
                Return m_AdditionnalInfo
            End Get
            Set(ByVal value As String)
                m_AdditionnalInfo = value
            End Set
        End Property

        Public Property DevicePath As String
            Get
                Return m_DevicePath
            End Get
            Set(ByVal value As String)
                m_DevicePath = value
            End Set
        End Property

        Public Property DateTimeStarted As DateTime
            Get
                Return m_DateTimeStarted
            End Get
            Set(ByVal value As DateTime)
                m_DateTimeStarted = value
            End Set
        End Property

        Public Property DateTimeEnded As DateTime
            Get
                Return m_DateTimeEnded
            End Get
            Set(ByVal value As DateTime)
                m_DateTimeEnded = value
            End Set
        End Property


        Public Property PreviousVersion As Version
            Get
                Return m_PreviousVersion
            End Get
            Set(ByVal value As Version)
                m_PreviousVersion = value
            End Set
        End Property

        Public Property AfterUpgradeVersion As Version
            Get
                Return m_AfterUpgradeVersion
            End Get
            Set(ByVal value As Version)
                m_AfterUpgradeVersion = value
            End Set
        End Property

        ''' <summary>
        ''' The attribute is only metadata for designers and serializers; the real starting value
        ''' comes from the initializer on m_NeedReboot.
        ''' </summary>
        <System.ComponentModel.DefaultValue(False)>
        Public Property NeedReboot As Boolean
            Get
                Return m_NeedReboot
            End Get
            Set(ByVal value As Boolean)
                m_NeedReboot = value
            End Set
        End Property

        ''' <summary>
        ''' Status, descriptions, end time and versions stay at their defaults (Nothing, zero or
        ''' DateTime.MinValue) until set.
        ''' </summary>
        Public Sub New(device As IDevice, devicePath As String, deviceName As String, DateTimeStarted As DateTime)
            m_Device = device
            m_DevicePath = devicePath
            m_DeviceName = deviceName
            m_DateTimeStarted = DateTimeStarted
        End Sub

    End Class

End Namespace
