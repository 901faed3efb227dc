' Gives the IP resource reader a typed view of MBusDeviceResource. The shadowed ObjectToRead casts
' the base value, and CanRead accepts that type and its subclasses.
Namespace Model.Configuration.IP.MBus

    ''' <summary>
    ''' Reads MBusDeviceResource and its subclasses with the IP resource reading, resolving type
    ''' names against this assembly.
    ''' </summary>
    Public Class MBusDeviceResourceXmlReader
        Inherits IPResourceXmlReader

        Public Shadows Property ObjectToRead() As MBusDeviceResource
            Get
                ' CType throws InvalidCastException if the base holds an object of some other
                ' type.
                Return CType(MyBase.ObjectToRead, MBusDeviceResource)
            End Get
            Set(value As MBusDeviceResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver() As [Shared].Properties.XmlTypeNameResolver
            Get
                ' A fresh resolver is created on every access, bound to the assembly that contains
                ' this class.
                Return New [Shared].Properties.XmlTypeNameResolver(System.Reflection.Assembly.GetExecutingAssembly())
            End Get
        End Property

        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(MBusDeviceResource).IsAssignableFrom(objectType)
        End Function

    End Class

End Namespace
