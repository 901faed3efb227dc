' Supplies device information that is fixed when the object is constructed, instead of being read
' from a device, and exposes it as an IDeviceInformationService. Refreshing leaves the data
' unchanged. The Refresh extension in ServiceExtensions calls the empty RefreshInformation and
' then SetRefreshed, so its only effect is to set IsRefreshed to True.
Namespace Services.Virtuals
    Public Class VirtualDeviceInformationService
        Implements IDeviceInformationService

        Private m_DeviceName As String
        Private m_ModelName As String
        Private m_ModelId As String
        Private m_HostId As String
        Private m_SoftwareVersion As Version
        Private m_Owner As INetworkObject

        ''' <summary>
        ''' Stays False until SetRefreshed runs. As a result, the first unforced Refresh call goes
        ''' through and every later unforced call is skipped.
        ''' </summary>
        Private m_IsRefreshed As Boolean = False

        Public ReadOnly Property DeviceName() As String Implements IDeviceInformationService.DeviceName
            Get
                Return m_DeviceName
            End Get
        End Property

        Public ReadOnly Property HostId() As String Implements IDeviceInformationService.HostId
            Get
                Return m_HostId
            End Get
        End Property

        Public ReadOnly Property ModelId() As String Implements IDeviceInformationService.ModelId
            Get
                Return m_ModelId
            End Get
        End Property

        Public ReadOnly Property ModelName() As String Implements IDeviceInformationService.ModelName
            Get
                Return m_ModelName
            End Get
        End Property

        Public ReadOnly Property SoftwareVersion() As Version Implements IDeviceInformationService.SoftwareVersion
            Get
                Return m_SoftwareVersion
            End Get
        End Property

        Public ReadOnly Property Owner As INetworkObject Implements IService.Owner
            Get
                Return m_Owner
            End Get
        End Property

        ''' <summary>
        '''     Indicates if the information has ever been updated.
        ''' </summary>
        Public ReadOnly Property IsRefreshed As Boolean Implements ISupportCaching.IsRefreshed
            Get
                Return m_IsRefreshed
            End Get
        End Property

        ''' <summary>
        '''     Forces the information to be refreshed one more time
        ''' </summary>
        Public Sub RefreshInformation() Implements ISupportCaching.RefreshInformation
        End Sub

        ''' <summary>
        '''     Indicates that the information has been updated at least once
        ''' </summary>
        Public Sub SetRefreshed() Implements ISupportCaching.SetRefreshed
            ' Nothing in this class sets the flag back to False, so once set it stays set for the
            ' life of the object.
            m_IsRefreshed = True
        End Sub

        ''' <summary>
        ''' Every value is stored as given, including Nothing. The constructor takes six arguments,
        ''' while ServiceManager.GetService passes only the owner to Activator.CreateInstance, so
        ''' ServiceManager cannot create this type.
        ''' </summary>
        Public Sub New(ByVal owner As INetworkObject, ByVal deviceName As String, ByVal hostId As String, ByVal modelName As String, ByVal modelId As String, ByVal softwareVersion As Version)
            MyBase.New()
            Me.m_Owner = owner
            Me.m_DeviceName = deviceName
            Me.m_HostId = hostId
            Me.m_ModelName = modelName
            Me.m_ModelId = modelId
            Me.m_SoftwareVersion = softwareVersion
        End Sub
    End Class
End Namespace
