Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 light sunblind resource gfx json reader for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    Public Class IP2LightAndSunblindModuleInputResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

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
        ''' Subclasses are accepted, and the readers below are registered for the exact runtime
        ''' type.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetLightAndSunblindModuleInputResource).IsAssignableFrom(objectType)
        End Function

#Region "Read Configuration"

        ''' <summary>
        ''' Reads the light and sunblind module input
        ''' </summary>
        ''' <param name="node">The node to read from</param>
        Protected Overrides Sub ReadConfigration(node As JToken)
            'Read light and sunblind module input
            ReadLightAndSunblindModuleInputConfiguration(node)

            'Read Bacnet metadata
            ReadBacnetConfiguration(node)
        End Sub

        ''' <summary>
        ''' Reads the light and sunblindmodule input info of a JSON node
        ''' </summary>
        ''' <param name="node">The node to read from</param>
        Private Sub ReadLightAndSunblindModuleInputConfiguration(node As JToken)
            ' The LightSunblindInput section is read before the Bacnet section and gets a new
            ' JsonAttributeResolver. The Bacnet read below passes none.
            ReadRequestConfiguration(node, "ReadLightSunblindInput", Sub(readerResolver As ObjectReaderResolver)
                                                                         'Read Light and sunblind module input info
                                                                         readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2LightAndSunblindModuleInputResourceJsonReader))
                                                                     End Sub, True, New JsonAttributeResolver())
        End Sub

        ''' <summary>
        ''' Read bacnet metadata
        ''' </summary>
        ''' <param name="node">Source node to read from </param>
        Private Sub ReadBacnetConfiguration(node As JToken)
            ' The Bacnet reader skips ObjectName and the description, so those values come only
            ' from the section read above.
            ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver As ObjectReaderResolver)
                                                             'Read light and sunblind module input bacnet object
                                                             readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2LightAndSunblindModuleInputResourceBacnetJsonReader))
                                                         End Sub, True)
        End Sub

#End Region


    End Class

End Namespace
