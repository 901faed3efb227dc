Imports Braretix.Gpl.Model.Configuration.Shared

Namespace Configuration.IP2.Synchronization

''' <summary>
''' Specific to Light and  sunblind module.
''' Temporary class for kit creation before json output json is available on ip2.
''' </summary>
Public Class IP2LightAndSunblindModuleResourceGfxJsonWriter
    Inherits IP2GfxConfigurableResourceJsonWriter

    ''' <summary>CTOR</summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>Gets the Resource we want to create the json from.</summary>
    Public Shadows Property ObjectToWrite As IP2BacnetLightAndSunblindModuleResource
        Get
            Return DirectCast(MyBase.ObjectToWrite, IP2BacnetLightAndSunblindModuleResource)
        End Get
        Set(value As IP2BacnetLightAndSunblindModuleResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
        ' IsAssignableFrom means subclasses of the module resource also use this packager.
        Return GetType(IP2BacnetLightAndSunblindModuleResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Returns the list of kit requests to package
    ''' </summary>
    Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
        ' We only need one request
        Return New List(Of IP2ConfigurationRequest) From {
            Me.GetLightAndSunblindModuleWriteRequest()
        }
    End Function

    ''' <summary>Gets pseudo kit for Light and Sunblind module</summary>
    Private Function GetLightAndSunblindModuleWriteRequest() As IP2ConfigurationRequest
        ' A single "Write" request with the module resource writer. Unlike the module requests
        ' built for inputs and outputs, it is not registered as transient and passes no attribute
        ' resolver.
        Return Me.CreateConfigurationWriteRequest(
            "Write",
        Sub(writerResolver) writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2LightAndSunblindModuleResourceJsonWriter))
            )

    End Function

End Class
End Namespace
