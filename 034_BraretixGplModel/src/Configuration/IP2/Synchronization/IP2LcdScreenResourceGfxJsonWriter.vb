' Packages an LCD screen resource into GFX configuration requests. GetRequestsToPackage returns
' exactly one "Write" request. That request's callback registers IP2LcdScreenResourceJsonWriter
' for the resource's runtime type, so that writer produces the payload. This mirrors the "Read"
' request built by the GFX reader.
Namespace Configuration.IP2.Synchronization

    Public Class IP2LcdScreenResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region "Properties"
        Public Overloads Property ObjectToWrite As IP2LcdScreenResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2LcdScreenResource)
            End Get
            Set(value As IP2LcdScreenResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

#Region "Methods"
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2LcdScreenResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest) From {GetLcdScreenWriteRequest()}
        End Function

#Region "Private"

        Private Function GetLcdScreenWriteRequest() As IP2ConfigurationRequest
            Return Me.CreateConfigurationWriteRequest("Write", Sub(writerResolver As Braretix.Shared.ObjectWrite.ObjectWriterResolver)
                                                                   writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2LcdScreenResourceJsonWriter))
                                                               End Sub)
        End Function

#End Region

#End Region

    End Class

End Namespace
