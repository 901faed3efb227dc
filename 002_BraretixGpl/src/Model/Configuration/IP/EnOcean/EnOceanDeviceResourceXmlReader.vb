Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Model.Configuration.IP.EnOcean

    ''' <summary>
    ''' Class deserializing an instance of <see cref="EnOceanDeviceResource"/> from an XML node.
    ''' </summary>
    Public Class EnOceanDeviceResourceXmlReader
        Inherits IPResourceXmlReader

        ''' <summary>
        ''' Gets or sets the <see cref="EnOceanDeviceResource"/> to read.
        ''' </summary>
        Public Overloads Property ObjectToRead As EnOceanDeviceResource
            Get
                ' DirectCast throws InvalidCastException if the base holds an object of another
                ' type.
                Return DirectCast(MyBase.ObjectToRead, EnOceanDeviceResource)
            End Get
            Set(value As EnOceanDeviceResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <see cref="[Shared].Properties.ObjectXmlReader.DefaultXmlTypeNameResolver"/>
        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As [Shared].Properties.XmlTypeNameResolver
            Get
                ' Type names in the XML resolve against this assembly; a new resolver is built on
                ' every access.
                Return New [Shared].Properties.XmlTypeNameResolver(Assembly.GetExecutingAssembly())
            End Get
        End Property

        ''' <see cref="[Shared].Properties.ObjectXmlReader.CanRead(Type)" />
        Public Overrides Function CanRead(objectType As Type) As Boolean
            ' Subclasses of EnOceanDeviceResource are accepted as well.
            Return GetType(EnOceanDeviceResource).IsAssignableFrom(objectType)
        End Function
    End Class
End Namespace
