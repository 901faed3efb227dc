' Turns a Modbus RS-485 network resource or a Modbus device resource into the configuration
' requests that the base writer packages. Each class narrows the inherited ObjectToWrite to its
' resource type and accepts that type and its subclasses in CanWrite. GetRequestsToPackage returns
' one request built by CreateConfigurationWriteRequest with the "Write" label and a callback. The
' callback registers the resource's runtime type on the resolver it receives, against the matching
' JSON writer. ObjectToWrite must be set before that callback runs.
Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Packages an RS-485 network resource into a single "Write" configuration request.
    ''' </summary>
    Public Class IP2ModbusRS485NetworkResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        '/////////////////////////////////////////////////////////////////////////
        ' Constructor
        '/////////////////////////////////////////////////////////////////////////

        Public Sub New()
        End Sub

        '/////////////////////////////////////////////////////////////////////////
        ' Properties
        '/////////////////////////////////////////////////////////////////////////

        Public Shadows Property ObjectToWrite As Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusRS485NetworkResource
            Get
                ' DirectCast passes Nothing through as Nothing. If code using a base-typed
                ' reference stored a different object type, this getter throws
                ' InvalidCastException.
                Return DirectCast(MyBase.ObjectToWrite, Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusRS485NetworkResource)
            End Get
            Set(ByVal value As Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusRS485NetworkResource)
                ' The value goes into the base property, so the shadowed property and any
                ' base-typed reference share one object. The shadowing only narrows the type.
                MyBase.ObjectToWrite = value
            End Set
        End Property

        '/////////////////////////////////////////////////////////////////////////
        ' Methods
        '/////////////////////////////////////////////////////////////////////////

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' IsAssignableFrom is true for the exact type and for any subclass. It is false for
            ' unrelated types and for Nothing.
            Return GetType(Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusRS485NetworkResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The list is created on every call, so each call yields a new request object rather than
        ''' a cached one.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            ' Exactly one request per resource. Adding requests here changes what is sent to the
            ' controller.
            Return New List(Of IP2ConfigurationRequest) From {GetModbusRS485NetworkWriteRequest()}
        End Function

        ''' <summary>
        ''' The lambda is only handed to CreateConfigurationWriteRequest here and is not run yet. If
        ''' ObjectToWrite is Nothing when it does run, GetType throws NullReferenceException.
        ''' </summary>
        Private Function GetModbusRS485NetworkWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("Write", Sub(writerResolver As Global.Braretix.Shared.ObjectWrite.ObjectWriterResolver)
                                                                ' ObjectToWrite is read when the callback runs. The
                                                                ' runtime type is registered, so a derived resource
                                                                ' is still written by the JSON writer.
                                                                writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2ModbusRS485NetworkResourceJsonWriter))
                                                            End Sub)
        End Function

    End Class

    ''' <summary>
    ''' Packages a Modbus device resource into a single "Write" configuration request, in the same
    ''' way as the network writer above.
    ''' </summary>
    Public Class IP2ModbusDeviceResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        '/////////////////////////////////////////////////////////////////////////
        ' Constructor
        '/////////////////////////////////////////////////////////////////////////

        Public Sub New()
        End Sub

        '/////////////////////////////////////////////////////////////////////////
        ' Properties
        '/////////////////////////////////////////////////////////////////////////

        Public Shadows Property ObjectToWrite As Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource
            Get
                ' Same cast rule as the network writer: Nothing stays Nothing, and another stored
                ' type throws InvalidCastException.
                Return DirectCast(MyBase.ObjectToWrite, Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource)
            End Get
            Set(ByVal value As Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource)
                ' Stores through the base property, so the device resource is the single object
                ' that the base writer holds.
                MyBase.ObjectToWrite = value
            End Set
        End Property

        '/////////////////////////////////////////////////////////////////////////
        ' Methods
        '/////////////////////////////////////////////////////////////////////////

        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            ' A network resource gives False here unless its class also derives from
            ' IP2ModbusDeviceResource.
            Return GetType(Global.Braretix.Gpl.Model.Configuration.IP2.IP2ModbusDeviceResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            ' Exactly one request per device resource, the same as the network writer. A second
            ' request added here would also be packaged.
            Return New List(Of IP2ConfigurationRequest) From {GetModbusDeviceWriteRequest()}
        End Function

        ''' <summary>
        ''' This is the device counterpart of GetModbusRS485NetworkWriteRequest. ObjectToWrite must
        ''' be non-Nothing when the callback runs, because GetType is called on it.
        ''' </summary>
        Private Function GetModbusDeviceWriteRequest() As IP2ConfigurationRequest
            Return CreateConfigurationWriteRequest("Write", Sub(writerResolver As Global.Braretix.Shared.ObjectWrite.ObjectWriterResolver)
                                                                ' Registers the runtime type, so derived device
                                                                ' resources are mapped to
                                                                ' IP2ModbusDeviceResourceJsonWriter.
                                                                writerResolver.RegisterObjectWriter(ObjectToWrite.GetType(), GetType(IP2ModbusDeviceResourceJsonWriter))
                                                            End Sub)
        End Function

    End Class

End Namespace
