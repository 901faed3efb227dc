' Supplies IPResourceXmlReader with a typed ObjectToRead for BacnetIPDeviceResource and limits
' CanRead to that type and the types derived from it.
Namespace Configuration.IP

    ''' <summary>
    ''' Only narrows ObjectToRead and CanRead; all reading is done by IPResourceXmlReader.
    ''' </summary>
    Public Class BacnetIPDeviceResourceXmlReader

        Inherits IPResourceXmlReader

        Public Overloads Property ObjectToRead() As BacnetIPDeviceResource
            Get
                ' DirectCast throws InvalidCastException if the base reader holds an object of
                ' another type.
                Return DirectCast(MyBase.ObjectToRead, BacnetIPDeviceResource)
            End Get
            Set(ByVal value As BacnetIPDeviceResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            Return GetType(BacnetIPDeviceResource).IsAssignableFrom(objectType)
        End Function

    End Class

End Namespace
