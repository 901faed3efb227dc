' Packages an IP2EnOceanDeviceResource into a configuration request for the IP2 configuration
' file. GetRequestsToPackage returns a single Write request whose callback registers
' IP2EnOceanDeviceResourceJsonWriter for the resource's runtime type. The request content is
' therefore written by that writer and its attribute provider.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite

Namespace Model.Configuration.IP2.Synchronization.EnOcean
''' <summary>
''' This Json writer take a EnOceanDeviceResource and convert it into a IP2ConfigurationJsonFile
''' </summary>
Public Class IP2EnOceanDeviceResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

#Region "Public Properties"

    ''' <summary>
    ''' Typed view of the base ObjectToWrite. The cast throws if another type was stored.
    ''' </summary>
    Public Shadows Property ObjectToWrite As IP2EnOceanDeviceResource
        Get
            Return CType(MyBase.ObjectToWrite, IP2EnOceanDeviceResource)
        End Get
        Set(value As IP2EnOceanDeviceResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

#End Region

#Region "Overrides Methods"

    ''' <inheritdoc/>
    Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
        Return GetType(IP2EnOceanDeviceResource).IsAssignableFrom(objectType)
    End Function

#End Region

#Region "Protected Methods"

    Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
        Return New List(Of IP2ConfigurationRequest) From {
            GetEnOceanDeviceWriteRequest()
        }
    End Function

#End Region

#Region "Private Methods"

    Private Function GetEnOceanDeviceWriteRequest() As IP2ConfigurationRequest
        Return CreateConfigurationWriteRequest("Write", Sub(writerResolver As ObjectWriterResolver)
                                                            ' The runtime type of the actual object is
                                                            ' registered, so a subclass of
                                                            ' IP2EnOceanDeviceResource is still written by the
                                                            ' device resource writer.
                                                            writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2EnOceanDeviceResourceJsonWriter))
                                                        End Sub)
    End Function

#End Region

End Class
End Namespace
