' Packages a sunblind output resource as two Gfx write requests. "WriteLightSunblind" is
' serialized by IP2SunblindOutputResourceModuleJsonWriter, and "WriteSunblindOutput" by
' IP2SunblindOutputResourceJsonWriter. Each request carries a lambda that registers the writer for
' the runtime type of ObjectToWrite, so ObjectToWrite must be set before packaging. Only the
' module request is registered with GfxPackager as transient. Only the output request gets a
' JsonAttributeResolver.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization.Common
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports System
Imports System.Collections.Generic

Namespace Configuration.IP2.Synchronization
    Public Class IP2SunblindOutputResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Sub New()
            MyBase.New()
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Typed view over the base ObjectToWrite; the cast throws for an unrelated resource type.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2BacnetSunblindOutputResource
            Set(value As IP2BacnetSunblindOutputResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return CType(MyBase.ObjectToWrite, IP2BacnetSunblindOutputResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputResource).IsAssignableFrom(objectType)
        End Function

#End Region

        ''' <summary>
        ''' The list holds the module request before the output request.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest) From {
                GetLightAndSunblindModuleWriteRequest(),
                GetSunblindOutputWriteRequest()
            }
        End Function

        ''' <summary>
        ''' The request is built, then registered through GfxPackager.RegisterTransientRequest, then
        ''' returned. The output request below gets no such registration.
        ''' </summary>
        Private Function GetLightAndSunblindModuleWriteRequest() As IP2ConfigurationRequest
            Dim writeReq As IP2ConfigurationRequest = CreateConfigurationWriteRequest("WriteLightSunblind",
                                                                                    Sub(writerResolver As ObjectWriterResolver)
                                                                                        writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(),
                                                                                                                            GetType(IP2SunblindOutputResourceModuleJsonWriter))
                                                                                    End Sub)

            GfxPackager.RegisterTransientRequest(writeReq)

            Return writeReq
        End Function

        ''' <summary>
        ''' Uses ObjectToWrite.GetType() rather than the declared type, so subclasses of the
        ''' resource still map to IP2SunblindOutputResourceJsonWriter.
        ''' </summary>
        Private Function GetSunblindOutputWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("WriteSunblindOutput",
                                                   Sub(writerResolver As ObjectWriterResolver)
                                                       writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(),
                                                                                           GetType(IP2SunblindOutputResourceJsonWriter))
                                                   End Sub,
                                                   New JsonAttributeResolver)
        End Function

    End Class
End Namespace
