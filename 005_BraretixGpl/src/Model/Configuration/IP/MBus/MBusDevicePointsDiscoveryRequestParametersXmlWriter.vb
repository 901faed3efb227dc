' Connects MBusDevicePointsDiscoveryRequestParameters to the generic component XML writing. The
' shadowed ObjectToWrite gives typed access to the base object. The resolver maps type names
' against the assembly that contains this class. CanWrite accepts the type and any subclass.
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.MBus

    ''' <summary>
    ''' There is no per-property handling here. ComponentXmlWriter writes every property, and type
    ''' names are resolved against this assembly.
    ''' </summary>
    Public Class MBusDevicePointsDiscoveryRequestParametersXmlWriter
        Inherits ComponentXmlWriter

        Public Shadows Property ObjectToWrite() As MBusDevicePointsDiscoveryRequestParameters
            Get
                ' CType throws InvalidCastException if the base holds an object of another type.
                Return CType(MyBase.ObjectToWrite, MBusDevicePointsDiscoveryRequestParameters)
            End Get
            Set(value As MBusDevicePointsDiscoveryRequestParameters)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
            Get
                Return New XmlTypeNameResolver(System.Reflection.Assembly.GetExecutingAssembly())
            End Get
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(MBusDevicePointsDiscoveryRequestParameters).IsAssignableFrom(objectType)
        End Function

    End Class

End Namespace
