Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 light sunblind resource input json reader for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2LightAndSunblindModuleInputResourceJsonAttributeProvider), "LightSunblindInput")>
    Public Class IP2LightAndSunblindModuleInputResourceJsonReader
        Inherits IP2ObjectResourceBacnetJsonReader

#Region "Properties"
        ''' <summary>
        ''' Light and sunblind module input to read
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetLightAndSunblindModuleInputResource
            Get
                ' Shadows only retypes the base slot. The cast throws InvalidCastException if
                ' another type was stored there.
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetLightAndSunblindModuleInputResource)
            End Get
            Set(value As IP2BacnetLightAndSunblindModuleInputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' This reader differs from the Bacnet input reader only in the provider key on the class.
        ''' Unlike that reader, it does not exclude ObjectName.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(objectType)
        End Function

    End Class

End Namespace
