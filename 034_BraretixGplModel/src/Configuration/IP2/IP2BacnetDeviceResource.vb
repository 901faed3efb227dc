Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization

Namespace Configuration.IP2

    ''' <summary>
    ''' The configuration side of the IP2 BACnet device resource: its data handler and the device
    ''' requests built from its component requests, as the other IP2 resources do.
    ''' </summary>
    Partial Public Class IP2BacnetDeviceResource

        ''' <summary>
        ''' Not serialized; the field initializer runs in both constructors, so a loaded resource
        ''' also gets its handler.
        ''' </summary>
        <NonSerialized> Private m_ConfigurationDataHandler As IP2ResourceConfigurationDataHandler = New IP2ResourceGenericConfigurationDataHandler(Of IP2DeviceGfxConfigurationAnalyzer)(Me)

        Public ReadOnly Property ConfigurationDataHandler As IP2ResourceConfigurationDataHandler Implements IIP2Resource.ConfigurationDataHandler
            Get
                Return m_ConfigurationDataHandler
            End Get
        End Property

        ''' <summary>
        ''' Each Provide method returns zero or one request and never Nothing.
        ''' </summary>
        Public Function ProvideWriteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideWriteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)()
            Dim configurationRequest = Me.CreateDeviceConfigurationWriteRequest()
            If configurationRequest IsNot Nothing Then
                requests.Add(configurationRequest)
            End If
            Return requests
        End Function

        Public Function ProvideReadRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideReadRequests
            Dim requests As New List(Of IP2ConfigurationRequest)()
            Dim configurationRequest = Me.CreateDeviceConfigurationReadRequest()
            If configurationRequest IsNot Nothing Then
                requests.Add(configurationRequest)
            End If
            Return requests
        End Function

        Public Function ProvideDeleteRequests() As List(Of IP2ConfigurationRequest) Implements IIP2Resource.ProvideDeleteRequests
            Dim requests As New List(Of IP2ConfigurationRequest)()
            Dim configurationRequest = Me.CreateDeviceConfigurationDeleteRequest()
            If configurationRequest IsNot Nothing Then
                requests.Add(configurationRequest)
            End If
            Return requests
        End Function

    End Class

End Namespace
