' Two GFX readers, one for PID analog value resources and one for PID resources. Each claims the
' types assignable to its resource. Its ReadConfigration reads only the "ReadBacnet" request
' through ReadRequestConfiguration. The callback given there registers the matching BACnet JSON
' reader for the resource's runtime type.
Imports Braretix.Shared.ObjectRead

Namespace Configuration.IP2.Synchronization
    Public Class IP2PidAnalogValueResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader


#Region "Properties"
        Public Shadows Property ObjectToRead As IP2BacnetPidAnalogValueResource
            Set(value As IP2BacnetPidAnalogValueResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetPidAnalogValueResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetPidAnalogValueResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Only the ReadBacnet request configuration is read for PID analog value resources.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
            ReadBacnetConfiguration(node)
        End Sub

#End Region

#Region "Packaging ReadBacnet Request"
        Private Sub ReadBacnetConfiguration(node As Newtonsoft.Json.Linq.JToken)
            ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver)
                                                             ' GetType gives the runtime type, so a subclass
                                                             ' instance is registered under its own type rather
                                                             ' than the declared one.
                                                             readerResolver.RegisterObjectReader(ObjectToRead.GetType, GetType(IP2PidAnalogValueResourceBacnetJsonReader))
                                                         End Sub)
        End Sub
#End Region

    End Class

    Public Class IP2PidResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader


#Region "Properties"
        Public Shadows Property ObjectToRead As IP2BacnetPidResource
            Set(value As IP2BacnetPidResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetPidResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetPidResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' This follows the same flow as the PID analog value reader above, differing only in the
        ''' resource type and the registered BACnet reader.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
            ReadBacnetConfiguration(node)
        End Sub

#End Region

#Region "Packaging ReadBacnet Request"
        Private Sub ReadBacnetConfiguration(node As Newtonsoft.Json.Linq.JToken)
            ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver)
                                                             ' IP2PidResourceBacnetJsonReader is registered under
                                                             ' the runtime type of the resource being read.
                                                             readerResolver.RegisterObjectReader(ObjectToRead.GetType, GetType(IP2PidResourceBacnetJsonReader))
                                                         End Sub)
        End Sub
#End Region

    End Class
End Namespace
