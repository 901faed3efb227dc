Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Ip2 light output resource gfx json reader for gfx synchronization. It uses a synchronizer JSON attribute provider.
    ''' </summary>
    Public Class IP2LightOutputResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

#Region "Properties"
        ''' <summary>
        ''' Light output to read
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2BacnetLightOutputResource
            Get
                ' Shadows only retypes the base slot. The cast throws InvalidCastException if
                ' another type was stored there.
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetLightOutputResource)
            End Get
            Set(value As IP2BacnetLightOutputResource)
                MyBase.ObjectToRead = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Subclasses are accepted, and the readers below are registered for the exact runtime
        ''' type.
        ''' </summary>
        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetLightOutputResource).IsAssignableFrom(objectType)
        End Function

#Region "Read Configuration"

        ''' <summary>
        ''' Reads the light output
        ''' </summary>
        ''' <param name="node">The node to read from</param>
        Protected Overrides Sub ReadConfigration(node As JToken)

            'Read light output
            ReadLightOutputConfiguration(node)

            'Read Bacnet metadata
            ReadBacnetConfiguration(node)
        End Sub

        ''' <summary>
        ''' Reads the light output info of a JSON node
        ''' </summary>
        ''' <param name="node">The node to read from</param>
        Private Sub ReadLightOutputConfiguration(node As JToken)
            ' The LightOutput section is read before the Bacnet section and gets a new
            ' JsonAttributeResolver. ObjectUnit and DefaultAction come only from this section,
            ' because the Bacnet reader skips them.
            ReadRequestConfiguration(node, "ReadLightOutput", Sub(readerResolver As ObjectReaderResolver)
                                                                  'Read light output info
                                                                  readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2LightOutputResourceJsonReader))
                                                              End Sub, True, New JsonAttributeResolver())
        End Sub

        ''' <summary>
        ''' Read bacnet metadata
        ''' </summary>
        ''' <param name="node">Source node to read from </param>
        Private Sub ReadBacnetConfiguration(node As JToken)
            ' The Bacnet reader never reads ObjectName, ObjectUnit, DefaultAction or the
            ' description.
            ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver As ObjectReaderResolver)
                                                             'Read light output bacnet object
                                                             readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2LightOutputResourceBacnetJsonReader))
                                                         End Sub, True)
        End Sub

#End Region


    End Class

End Namespace
