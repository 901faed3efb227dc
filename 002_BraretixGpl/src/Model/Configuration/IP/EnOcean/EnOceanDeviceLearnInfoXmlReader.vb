' Reads an EnOceanDeviceLearnInfo from an XML node by reusing the inherited component reading and
' only narrowing its types. The typed ObjectToRead wraps the base property, while CanRead and the
' type name resolver decide which objects and XML type names this reader handles.
Imports System.Reflection
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml


Namespace Model.Configuration.IP.EnOcean

    ''' <summary>
    ''' Class reading a <see cref="EnOceanDeviceLearnInfo"/> from an Xml node.
    ''' </summary>
    Public Class EnOceanDeviceLearnInfoXmlReader
        Inherits ComponentXmlReader

        ''' <summary>
        ''' Gets or sets the <see cref="EnOceanDeviceLearnInfo"/> to read.
        ''' </summary>
        Public Overloads Property ObjectToRead As EnOceanDeviceLearnInfo
            Get
                ' DirectCast throws InvalidCastException if the base property holds an object of
                ' another type.
                Return DirectCast(MyBase.ObjectToRead, EnOceanDeviceLearnInfo)
            End Get
            Set(value As EnOceanDeviceLearnInfo)
                MyBase.ObjectToRead = value
            End Set
        End Property

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
            Get
                ' A new resolver is built on each access and resolves type names against the
                ' executing assembly.
                Return New XmlTypeNameResolver(Assembly.GetExecutingAssembly())
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            ' IsAssignableFrom accepts EnOceanDeviceLearnInfo and any class derived from it.
            Return GetType(EnOceanDeviceLearnInfo).IsAssignableFrom(objectType)
        End Function

    End Class
End Namespace
