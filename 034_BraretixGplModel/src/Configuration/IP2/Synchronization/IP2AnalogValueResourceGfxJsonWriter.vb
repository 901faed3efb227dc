' Packages an analog value resource for writing to the device as a list of configuration requests.
' GetRequestsToPackage yields exactly one request, "WriteBacnet", which the base class's
' CreateConfigurationWriteRequest builds. A callback maps the resource's runtime type to
' IP2AnalogValueResourceBacnetJsonWriter, so that writer produces the request's content.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Namespace Configuration.IP2.Synchronization
''' <summary>
''' JSON serialization for <see cref="IP2BacnetAnalogValueResource" />.
''' </summary>
Public Class IP2AnalogValueResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    Public Shadows Property ObjectToWrite As IP2BacnetAnalogValueResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetAnalogValueResource)
        End Get
        Set(value As IP2BacnetAnalogValueResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return (GetType(IP2BacnetAnalogValueResource).IsAssignableFrom(objectType))
    End Function

    Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
        ' A new list is built on each call, so each caller gets its own list to change.
        Dim requests As New List(Of IP2ConfigurationRequest)

        requests.Add(GetBacnetWriteRequest())

        Return requests
    End Function

    Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
        Dim writeRequest As IP2ConfigurationRequest = CreateConfigurationWriteRequest(
            "WriteBacnet",
            Sub(w) w.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2AnalogValueResourceBacnetJsonWriter))
        )
        Return writeRequest
    End Function
End Class
End Namespace
