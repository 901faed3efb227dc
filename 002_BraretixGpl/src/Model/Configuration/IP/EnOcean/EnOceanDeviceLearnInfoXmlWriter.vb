' Writes an EnOceanDeviceLearnInfo to an XML node, leaving property output to the inherited
' component writer. The typed ObjectToWrite wraps the base property, and CanWrite with the type
' name resolver decides which objects this writer takes and how their XML type names are resolved.
Imports System.Reflection
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml


Namespace Model.Configuration.IP.EnOcean

    ''' <summary>
    ''' Class writing a <see cref="EnOceanDeviceLearnInfo"/> to an Xml node.
    ''' </summary>
    Public Class EnOceanDeviceLearnInfoXmlWriter
        Inherits ComponentXmlWriter

        ''' <summary>
        ''' Gets or sets the <see cref="EnOceanDeviceLearnInfo"/> to write.
        ''' </summary>
        Public Overloads Property ObjectToWrite As EnOceanDeviceLearnInfo
            Get
                ' DirectCast throws InvalidCastException if the base property holds an object of
                ' another type.
                Return DirectCast(MyBase.ObjectToWrite, EnOceanDeviceLearnInfo)
            End Get
            Set(value As EnOceanDeviceLearnInfo)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <see cref="ObjectXmlWriter.DefaultXmlTypeNameResolver" />
        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
            Get
                ' A new resolver over the executing assembly is built on each access.
                Return New XmlTypeNameResolver(Assembly.GetExecutingAssembly())
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            ' Subclasses of EnOceanDeviceLearnInfo are accepted too.
            Return GetType(EnOceanDeviceLearnInfo).IsAssignableFrom(objectType)
        End Function
    End Class
End Namespace
