' Packages an IP2SmartSenseObjectResource into a gfx file as a list of configuration write
' requests instead of writing its properties directly. GetRequestsToPackage builds three requests
' in order: the SmartSense module write, the SmartSense input write and the BACnet object write.
' Each of them maps the resource's runtime type to a different writer class. Two BACnet binding
' writes follow, each built from a binding looked up by name in the resource's binding manager.
' Only the module request is also registered with GfxPackager as transient.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Gpl.Model.IO.Common.Parcels
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model.Common

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The json writer for a gfx file
    ''' </summary>
    Public Class IP2SmartSenseObjectResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region "Object Properties"
        ''' <summary> The object to write </summary>
        Public Shadows property ObjectToWrite As IP2SmartSenseObjectResource
            Get
                ' DirectCast throws if the base holds another type; CanWrite admits only
                ' IP2SmartSenseObjectResource and its subtypes.
                Return DirectCast(MyBase.ObjectToWrite,IP2SmartSenseObjectResource)
            End Get
            Set (value as IP2SmartSenseObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End property

#End Region

#Region "Override Methods"
        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2SmartSenseObjectResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            ' The list order fixes the packaging order: the module write, then the input write,
            ' then the BACnet object write.
            Dim requests = New List(Of IP2ConfigurationRequest) From {GetSmartSenseModuleWriteRequest(), GetSmartSenseObjectWriteRequest(), GetBacnetWriteRequest()}

            ' The binding requests always go after the three object requests.
            requests.AddRange(GetBindingWriteRequests())

            Return requests
        End Function

#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Get the configuration write request for the SmartSense module
        ''' </summary>
        ''' <returns>The write request for the SmartSense module</returns>
        Private Function GetSmartSenseModuleWriteRequest() As IP2ConfigurationRequest
            ' The lambda receives the request's writer resolver and maps the resource's runtime
            ' type to the module writer. Within this request, that writer handles the resource
            ' instead of this gfx writer.
            Dim request = CreateConfigurationWriteRequest("WriteSmartSense", Sub(writerResolver)
                                                                                 writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2SmartSenseObjectResourceSmartSenseModuleJsonWriter))
                                                                             End Sub)
            ' This is the only request here that is registered as transient; the input, BACnet and
            ' binding requests are not.
            GfxPackager.RegisterTransientRequest(request)
            Return request
        End Function

        ''' <summary>
        ''' Get the configuration write request for the SmartSense IO
        ''' </summary>
        ''' <returns>The write request for the SmartSense IO</returns>
        Private Function GetSmartSenseObjectWriteRequest() As IP2ConfigurationRequest
            ' Unlike the other requests, this one is given a newly created JsonAttributeResolver
            ' as its third argument.
            Return CreateConfigurationWriteRequest("WriteSmartSenseInput",
                                                   Sub(writerResolver)
                                                       ' The input writer reads its attributes in the
                                                       ' "SmartSenseInput" context, so the COV, broadcast
                                                       ' and alarm properties are hidden and the object
                                                       ' name is written as "name".
                                                       writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2SmartSenseObjectResourceSmartSenseInputJsonWriter))
                                                   End Sub,
                                                   New JsonAttributeResolver(
                                                   ))
        End Function

        ''' <summary>
        ''' Get the configuration write request for the bacnet object
        ''' </summary>
        ''' <returns>The write request for the bacnet object</returns>
        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("WriteBacnet", Sub(writerResolver)
                                                                      ' The BACnet writer reads its attributes in the
                                                                      ' "Bacnet" context, so it writes the COV and alarm
                                                                      ' properties that the input write hides.
                                                                      writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2SmartSenseObjectResourceBacnetJsonWriter))
                                                                  End Sub)
        End Function

        ''' <summary>
        ''' Get the configuration writes for the BACnet bindings
        ''' </summary>
        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim bindingRequests = New List(Of IP2ConfigurationRequest)()

            ' The input binding is looked up by its fixed name and passed directly to the request,
            ' with Nothing as the third argument.
            Dim bindingInput As Binding = ObjectToWrite.BindingManager.GetBinding("BacnetSmartSenseInput")
            bindingRequests.Add(CreateConfigurationWriteRequest("WriteBacnetSmartSenseInputBinding", bindingInput, Nothing))

            ' The reliability binding is handled the same way under its own name and request name.
            Dim bindingReliability As Binding = ObjectToWrite.BindingManager.GetBinding("BacnetSmartSenseInputReliability")
            bindingRequests.Add(CreateConfigurationWriteRequest("WriteBacnetSmartSenseInputReliabilityBinding", bindingReliability, Nothing))

            ' The list always holds exactly two requests: the input binding first, then the
            ' reliability binding.
            Return bindingRequests
        End Function

#End Region
    End Class

End Namespace
