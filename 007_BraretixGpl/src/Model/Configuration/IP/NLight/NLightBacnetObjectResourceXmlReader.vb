Namespace Model.Configuration.IP.NLight

    ''' <summary>
    ''' Reads the nLight BACnet object resources; the BACnet-IP object reader does the work.
    ''' </summary>
    Public Class NLightBacnetObjectResourceXmlReader
        Inherits BacnetIPObjectResourceXmlReader

        Public Overloads Property ObjectToRead() As NLightBacnetObjectResource
            Get
                Return DirectCast(MyBase.ObjectToRead, NLightBacnetObjectResource)
            End Get
            Set(ByVal value As NLightBacnetObjectResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(ByVal objectType As Type) As Boolean
            Return GetType(NLightBacnetObjectResource).IsAssignableFrom(objectType)
        End Function

    End Class

End Namespace
