' Reads an RS-485 Modbus network resource from JSON in two layers. The Gfx reader handles the
' configuration request named "Read". Its callback registers
' IP2ModbusRS485NetworkResourceJsonReader for the resource's runtime type. That reader uses the
' generic IP resource reading for everything except the port, which is turned into a port name
' before it is stored.
Imports Braretix.Gpl.Model.Configuration.IP2.Device.Common
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.ObjectRead
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json

Namespace Configuration.IP2.Synchronization
    Public Class IP2ModbusRS485NetworkResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        Public Overloads Property ObjectToRead As IP2ModbusRS485NetworkResource
            Set(value As IP2ModbusRS485NetworkResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return MyBase.ObjectToRead
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2ModbusRS485NetworkResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadConfigration(node As JToken)
            ' Only one configuration request is read for this resource.
            ReadModbusRS485NetworkConfiguration(node)
        End Sub

        Private Sub ReadModbusRS485NetworkConfiguration(node As JToken)
            ' The lambda registers against ObjectToRead.GetType, the runtime type, so an instance
            ' of a subclass is read by the same reader.
            ReadRequestConfiguration(node, "Read", Sub(readerResolver As ObjectReaderResolver) readerResolver.RegisterObjectReader(ObjectToRead.GetType, GetType(IP2ModbusRS485NetworkResourceJsonReader)), True)
        End Sub
    End Class

    <ObjectAttributeProvider(GetType(IP2ModbusRS485NetworkResourceJsonAttributeProvider))>
    Public Class IP2ModbusRS485NetworkResourceJsonReader
        Inherits IPResourceJsonReader

        Public Overloads Property ObjectToRead As IP2ModbusRS485NetworkResource
            Set(value As IP2ModbusRS485NetworkResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return MyBase.ObjectToRead
            End Get
        End Property

        Public Overrides Function CanRead(objectType As Type) As Boolean
            Return GetType(IP2ModbusRS485NetworkResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                ' Port is matched by reference identity and never reaches the base reader; every
                ' other property is read by MyBase.
                Case prop Is ObjectToRead.Port
                    ReadPortFromJObject(node)

                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)

            End Select
        End Sub

        Private Sub ReadPortFromJObject(node As JContainer)
            ' The port is looked up by its JSON property name directly under node, with no
            ' property path in front.
            Dim portPath = AttributeResolver.GetJsonPropertyName(ObjectToRead.Port)

            Dim port As String = Nothing
            ' When the element is absent nothing is assigned, and PortName keeps its current
            ' value.
            If JsonTools.ReadIfAvailable(node, portPath, port) Then
                ' The port text is not stored in Port: GetPortName maps it, and the result is set
                ' on PortName through FastSetValue.
                ObjectToRead.PortName.FastSetValue(IPModbusRS485NetworkResource.GetPortName(port))
            End If
        End Sub
    End Class
End Namespace
