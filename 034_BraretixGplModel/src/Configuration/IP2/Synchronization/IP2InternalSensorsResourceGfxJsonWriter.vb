' GFX writer for internal sensors resources: it claims any type assignable to
' IP2InternalSensorsResource and packages no configuration requests.
Namespace Configuration.IP2.Synchronization
    Public Class IP2InternalSensorsResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region " Properties "
        Public Shadows Property ObjectToWrite As IP2InternalSensorsResource
            Set(value As IP2InternalSensorsResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return CType(MyBase.ObjectToWrite, IP2InternalSensorsResource)
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2InternalSensorsResource).IsAssignableFrom(objectType)
        End Function

#End Region

#Region " Packaging Request "

        ''' <summary>
        ''' Each call returns a new empty list, so unlike the other GFX writers here, no WriteBacnet
        ''' request is produced.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest)
        End Function

#End Region

    End Class
End Namespace
