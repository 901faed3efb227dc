' Two GFX readers, one for multi-state value resources and one for binary value resources. Each
' claims the types assignable to its resource. On ReadConfigration, each hands the node to
' ReadRequestConfiguration for the "ReadBacnet" request, together with a callback that registers
' the matching BACnet JSON reader for the resource's runtime type.
Imports Braretix.Shared.ObjectRead

Namespace Configuration.IP2.Synchronization
    Public Class IP2MultiStateValueResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

#Region "Properties"
        Public Shadows Property ObjectToRead As IP2BacnetMultiStateValueResource
            Set(value As IP2BacnetMultiStateValueResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetMultiStateValueResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetMultiStateValueResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Only the ReadBacnet request configuration is read for this resource.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
            ReadBacnetConfiguration(node)
        End Sub

#End Region

#Region "Packaging ReadBacnet Request"
        Private Sub ReadBacnetConfiguration(node As Newtonsoft.Json.Linq.JToken)
            ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver)
                                                             ' ObjectToRead.GetType is the runtime type, so a
                                                             ' subclass instance is registered under its own type
                                                             ' rather than the declared one.
                                                             readerResolver.RegisterObjectReader(ObjectToRead.GetType, GetType(IP2MultiStateValueResourceBacnetJsonReader))
                                                         End Sub)
        End Sub
#End Region

    End Class

    Public Class IP2BinaryValueResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

#Region "Properties"
        Public Shadows Property ObjectToRead As IP2BacnetBinaryValueResource
            Set(value As IP2BacnetBinaryValueResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return CType(MyBase.ObjectToRead, IP2BacnetBinaryValueResource)
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2BacnetBinaryValueResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' This follows the same flow as the multi-state reader above, differing only in the
        ''' resource type and the BACnet reader registered.
        ''' </summary>
        Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
            ReadBacnetConfiguration(node)
        End Sub

#End Region

#Region "Packaging ReadBacnet Request"
        Private Sub ReadBacnetConfiguration(node As Newtonsoft.Json.Linq.JToken)
            ReadRequestConfiguration(node, "ReadBacnet", Sub(readerResolver)
                                                             ' The registered
                                                             ' IP2BinaryValueResourceBacnetJsonReader turns
                                                             ' "Active"/"Inactive" default-value text into a
                                                             ' boolean.
                                                             readerResolver.RegisterObjectReader(ObjectToRead.GetType, GetType(IP2BinaryValueResourceBacnetJsonReader))
                                                         End Sub)
        End Sub
#End Region

    End Class

End Namespace
