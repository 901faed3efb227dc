' Gives the IP resource writer a typed view of MBusDeviceResource. The shadowed ObjectToWrite
' casts the base value, and CanWrite accepts that type and its subclasses.
Namespace Model.Configuration.IP.MBus

    ''' <summary>
    ''' Writes MBusDeviceResource and its subclasses with the IP resource writing, resolving type
    ''' names against this assembly.
    ''' </summary>
    Public Class MBusDeviceResourceXmlWriter
        Inherits IPResourceXmlWriter

        Public Shadows Property ObjectToWrite() As MBusDeviceResource
            Get
                ' CType throws InvalidCastException if the base holds an object of some other
                ' type.
                Return CType(MyBase.ObjectToWrite, MBusDeviceResource)
            End Get
            Set(value As MBusDeviceResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver() As [Shared].Properties.XmlTypeNameResolver
            Get
                ' A fresh resolver is created on every access, bound to the assembly that contains
                ' this class.
                Return New [Shared].Properties.XmlTypeNameResolver(System.Reflection.Assembly.GetExecutingAssembly())
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(MBusDeviceResource).IsAssignableFrom(objectType)
        End Function

    End Class

End Namespace
