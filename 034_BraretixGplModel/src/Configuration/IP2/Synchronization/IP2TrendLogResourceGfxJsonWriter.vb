' Packages a trend log resource for writing to the device as a single "WriteBacnet" configuration
' request. The base class's CreateConfigurationWriteRequest builds the request. A callback maps
' the resource's runtime type to IP2TrendLogResourceBacnetJsonWriter, so that writer produces the
' content. GetRequestsToPackage returns a new one-item list on each call.
Imports Braretix.Gpl.Model.Configuration.IP
Namespace Configuration.IP2.Synchronization
''' <summary>
''' JSON serialization for <see cref="IP2BacnetTrendLogResource" />.
''' </summary>
Public Class IP2TrendLogResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    Public Shadows Property ObjectToWrite As IP2BacnetTrendLogResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetTrendLogResource)
        End Get
        Set(value As IP2BacnetTrendLogResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    ''' <summary>
    ''' Because IsAssignableFrom is used, subclasses of the trend log resource are accepted too.
    ''' </summary>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return (GetType(IP2BacnetTrendLogResource).IsAssignableFrom(objectType))
    End Function

    Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
        Dim requests As New List(Of IP2ConfigurationRequest)

        requests.Add(GetBacnetWriteRequest())

        Return requests
    End Function

    Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
        Dim writeRequest As IP2ConfigurationRequest = CreateConfigurationWriteRequest(
            "WriteBacnet",
            Sub(w) w.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2TrendLogResourceBacnetJsonWriter))
        )
        Return writeRequest
    End Function
End Class
End Namespace
