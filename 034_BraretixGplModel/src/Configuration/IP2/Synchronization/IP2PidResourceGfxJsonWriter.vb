' GFX writer for PID resources. It claims types assignable to IP2BacnetPidResource and packages
' one "WriteBacnet" request. That request's callback registers IP2PidResourceBacnetJsonWriter for
' the resource's runtime type.
Imports Braretix.Shared.ObjectWrite

Namespace Configuration.IP2.Synchronization

    Public Class IP2PidResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region " Properties "

        Public Shadows Property ObjectToWrite As IP2BacnetPidResource
            Set(value As IP2BacnetPidResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetPidResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetPidResource).IsAssignableFrom(objectType)
        End Function

#End Region

#Region "Packaging Requests"

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            ' Each call builds a fresh list containing only the BACnet write request.
            Return New List(Of IP2ConfigurationRequest) From {GetBacnetWriteRequest()}
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("WriteBacnet", Sub(resolver)
                                                                      ' The registration uses the runtime type from
                                                                      ' GetType, so subclass instances are covered under
                                                                      ' their own type.
                                                                      resolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2PidResourceBacnetJsonWriter))
                                                                  End Sub)
        End Function

#End Region

    End Class

End Namespace
