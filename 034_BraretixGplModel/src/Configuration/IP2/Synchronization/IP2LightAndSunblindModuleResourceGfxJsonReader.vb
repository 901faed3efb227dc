Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 light sunblind resource gfx json reader for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    Public Class IP2LightAndSunblindModuleResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

#Region "Properties"
        ''' <summary>
        ''' Light and sunblind module to read
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetLightAndSunblindModuleResource
            Get
                ' Shadows only retypes the base slot. The cast throws InvalidCastException if
                ' another type was stored there.
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetLightAndSunblindModuleResource)
            End Get
            Set(value As IP2BacnetLightAndSunblindModuleResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetLightAndSunblindModuleResource).IsAssignableFrom(objectType)
        End Function

#Region "Read Configuration"

        ''' <summary>
        ''' Reads the module base properties
        ''' </summary>
        ''' <param name="node">The node to read from</param>
        Protected Overrides Sub ReadConfigration(node As JToken)

            'Read module info
            ReadLightAndSunblindModuleConfiguration(node)
        End Sub

        ''' <summary>
        ''' Reads the module info of a JSON node
        ''' </summary>
        ''' <param name="node">The node to read from</param>
        Private Sub ReadLightAndSunblindModuleConfiguration(node As JToken)
            ' Only the "Read" section is read for a module. Unlike inputs and outputs, no Bacnet
            ' section is read here.
            ReadRequestConfiguration(node, "Read", Sub(readerResolver As ObjectReaderResolver)
                                                       'Read module info
                                                       readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2LightAndSunblindModuleResourceJsonReader))
                                                   End Sub, True)
        End Sub

#End Region


    End Class

End Namespace
