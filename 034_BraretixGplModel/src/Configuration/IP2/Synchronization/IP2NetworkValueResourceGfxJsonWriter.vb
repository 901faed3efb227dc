' Writes an IP2 BACnet network value resource as a set of configuration write requests. The list
' holds one request for the remote device, one for the remote object and one per remote property,
' in that order. The device and object requests each register a dedicated writer for the
' resource's runtime type on their own writer resolver. Each property request targets the remote
' property object itself, with no resolver setup. Only the device request is registered with
' GfxPackager as transient.
#Region "Imports"

Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Shared.ObjectWrite

#End Region

Namespace Configuration.IP2.Synchronization

    Public Class IP2NetworkValueResourceGfxJsonWriter

        Inherits IP2GfxConfigurableResourceJsonWriter


#Region "Properties"

        Public Overloads Property ObjectToWrite As IP2BacnetNetworkValueResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetNetworkValueResource)
            End Get
            Set(value As IP2BacnetNetworkValueResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return (GetType(IP2BacnetNetworkValueResource).IsAssignableFrom(objectType))
        End Function

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)

            ' Device first, then object, then properties in the order GetRemoteProperties returns
            ' them; with no remote properties the list holds just two requests.
            Dim writeRequests As New List(Of IP2ConfigurationRequest) From {
                Me.GetBacnetWriteRemoteDeviceRequest(), Me.GetBacnetWriteRemoteObjectRequest()
            }
            writeRequests.AddRange(Me.GetBacnetWriteRemotePropertyRequests())

            Return writeRequests

        End Function

        Private Function GetBacnetWriteRemoteDeviceRequest() As IP2ConfigurationRequest

            Dim request As IP2ConfigurationRequest = CreateConfigurationWriteRequest("WriteBacnetRemoteDevice",
                Sub(writerResolver As ObjectWriterResolver)
                    ' Registered against the runtime type of the resource, so the lookup matches
                    ' the exact object being written.
                    writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2NetworkValueResourceBacnetRemoteDeviceJsonWriter))
                End Sub)
            ' Only this request is marked transient; the object and property requests are returned
            ' without that registration.
            GfxPackager.RegisterTransientRequest(request)

            Return request

        End Function

        Private Function GetBacnetWriteRemoteObjectRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("WriteBacnetRemoteObject",
                Sub(writerResolver As ObjectWriterResolver)
                    writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2NetworkValueResourceBacnetRemoteObjectJsonWriter))
                End Sub)
        End Function

        Private Function GetBacnetWriteRemotePropertyRequests() As List(Of IP2ConfigurationRequest)

            Dim retVal As New List(Of IP2ConfigurationRequest)

            For Each remoteProp As IP2NetworkValueRemoteProperty In ObjectToWrite.GetRemoteProperties()

                ' The remote property is passed as the object to write, with no resolver callback.
                retVal.Add(CreateConfigurationWriteRequest("WriteBacnetRemoteProperty", remoteProp, Nothing))

            Next

            Return retVal

        End Function

#End Region

    End Class

End Namespace
