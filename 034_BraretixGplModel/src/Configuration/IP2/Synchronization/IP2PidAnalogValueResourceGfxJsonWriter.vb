' GFX writer for PID analog value resources. It claims types assignable to
' IP2BacnetPidAnalogValueResource and packages exactly one "WriteBacnet" request. That request's
' resolver callback registers IP2PidAnalogValueResourceBacnetJsonWriter for the resource's runtime
' type.
Imports Braretix.Shared.ObjectWrite

Namespace Configuration.IP2.Synchronization

    Public Class IP2PidAnalogValueResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region " Properties "

        Public Shadows Property ObjectToWrite As IP2BacnetPidAnalogValueResource
            Set(value As IP2BacnetPidAnalogValueResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetPidAnalogValueResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetPidAnalogValueResource).IsAssignableFrom(objectType)
        End Function

#End Region

#Region "Packaging Requests"

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            ' The list is rebuilt on every call and always holds the single BACnet write request.
            Return New List(Of IP2ConfigurationRequest) From {GetBacnetWriteRequest()}
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("WriteBacnet", Sub(resolver)
                                                                      ' GetType gives the runtime type, so an instance of
                                                                      ' a subclass gets this writer registered under its
                                                                      ' own type.
                                                                      resolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2PidAnalogValueResourceBacnetJsonWriter))
                                                                  End Sub)
        End Function


#End Region

    End Class

End Namespace
