Imports System.Collections.Generic

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 led lights resource gfx json writer for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    Public Class IP2LedLightsResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

#Region "Properties"
        ''' <summary>
        ''' Led lights to write
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2LedLightsResource
            Get
                ' Shadows only retypes the base slot. The cast throws InvalidCastException if
                ' another type was stored there.
                Return DirectCast(MyBase.ObjectToWrite, IP2LedLightsResource)
            End Get
            Set(value As IP2LedLightsResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property
#End Region

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2LedLightsResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' A new, empty list on every call, so this writer packages no configuration requests.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            Return New List(Of IP2ConfigurationRequest)
        End Function

    End Class

End Namespace
