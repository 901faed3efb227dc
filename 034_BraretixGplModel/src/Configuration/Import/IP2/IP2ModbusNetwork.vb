Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.Import.IP2


    ''' <summary>
    ''' Modbus RS485 Network import handler
    ''' </summary>
    Public Class IP2ModbusRS485NetworkImportHandler

        Inherits IP2ResourceImportHandler

        ''' <summary>
        ''' Gets the type of objects imported by the handler
        ''' </summary>
        ''' <value>A <see cref="System.Type"/> object as the type of objects imported by the handler</value>
        Public Overrides ReadOnly Property ImportedObjectType As Type
            Get
                ' The network handler and the device handler below differ only in the resource and
                ' import info types they return. Both use the same "List" and "Read" request
                ' names.
                Return GetType(IP2ModbusRS485NetworkResource)
            End Get
        End Property

        ''' <summary>
        ''' Gets the type of import information expected by the handler
        ''' </summary>
        ''' <value>A <see cref="Type"/> Object as the type of import information expected by the handler</value>
        Public Overrides ReadOnly Property ImportInfoType As Type
            Get
                Return GetType(IP2ModbusRS485NetworkImportInfo)
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of request to list network resources
        ''' </summary>
        ''' <value>The name of a request to list network resources</value>
        Protected Overrides ReadOnly Property ListRequestName As String
            Get
                ' Request names are plain strings handed to the base handler. Renaming one breaks
                ' the match with the request of that name defined for this resource.
                Return "List"
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of request to read a network resource
        ''' </summary>
        ''' <value>The name of a request to read a network resource</value>
        Protected Overrides ReadOnly Property ReadRequestName As String
            Get
                Return "Read"
            End Get
        End Property

        Public Sub New(project As Project)
            MyBase.New(project)
        End Sub


    End Class

    ''' <summary>
    ''' Imports Modbus devices in the same way the network handler imports networks, with its own
    ''' resource and import info types.
    ''' </summary>
    Public Class IP2ModbusDeviceImportHandler
        Inherits IP2ResourceImportHandler

        Public Overrides ReadOnly Property ImportedObjectType As Type
            Get
                Return GetType(IP2ModbusDeviceResource)
            End Get
        End Property

        Public Overrides ReadOnly Property ImportInfoType As Type
            Get
                Return GetType(IP2ModbusDeviceImportInfo)
            End Get
        End Property

        Protected Overrides ReadOnly Property ListRequestName As String
            Get
                Return "List"
            End Get
        End Property

        Protected Overrides ReadOnly Property ReadRequestName As String
            Get
                Return "Read"
            End Get
        End Property

        Public Sub New(project As Project)
            MyBase.New(project)
        End Sub

    End Class

    ''' <summary>
    ''' IP2 ModbusRS485 Network import information
    ''' </summary>
    <ObjectJsonReaderAttribute(GetType(IP2ModbusRS485NetworkImportInfoJsonReader))>
    Public Class IP2ModbusRS485NetworkImportInfo

        Inherits KeyBasedResourceImportInfo
        Implements IReadableObject

        ''' <summary>
        ''' The key is what identifies the network. Its reader fills Name from the JSON "key" field.
        ''' </summary>
        Public Sub New(key As String)
            MyBase.New(key)
        End Sub

    End Class

    ''' <summary>
    ''' The attribute links this type to its JSON reader. That reader's generic argument has to stay
    ''' this type.
    ''' </summary>
    <ObjectJsonReaderAttribute(GetType(IP2ModbusDeviceImportInfoJsonReader))>
    Public Class IP2ModbusDeviceImportInfo
        Inherits KeyBasedResourceImportInfo
        Implements IReadableObject

        Public Sub New(key As String)
            MyBase.New(key)
        End Sub

    End Class

    ''' <summary>
    ''' Provides a JSON object reader for <see cref="IP2ModbusRS485NetworkImportInfo"/>
    ''' </summary>
    Public Class IP2ModbusRS485NetworkImportInfoJsonReader

        Inherits GenericJsonReflectionReader(Of IP2ModbusRS485NetworkImportInfo)

        ''' <summary>
        ''' Gets a collection of object for reading properties by reflection
        ''' </summary>
        ''' <value>A collection of object for reading properties info by reflection</value>
        Protected Overrides ReadOnly Property PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo) = New List(Of IJsonProperyReflectionReadInfo) From {
            New JsonProperyReflectionReadInfo(Of String)("Name", "key"),
            New JsonProperyReflectionReadInfo(Of String)("Description", "description")
        }

    End Class

    ''' <summary>
    ''' The multi-sensor readers take Name from "name", but the Modbus readers take it from "key".
    ''' </summary>
    Public Class IP2ModbusDeviceImportInfoJsonReader
        Inherits GenericJsonReflectionReader(Of IP2ModbusDeviceImportInfo)

        Protected Overrides ReadOnly Property PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo) = New List(Of IJsonProperyReflectionReadInfo) From {
            New JsonProperyReflectionReadInfo(Of String)("Name", "key"),
            New JsonProperyReflectionReadInfo(Of String)("Description", "description")
        }

    End Class

End Namespace
