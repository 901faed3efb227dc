Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Tools

Namespace Configuration.Import.IP2


    Public Class IP2MultiSensorObjectImportInfoJsonReader

        Inherits GenericJsonReflectionReader(Of IP2MultiSensorObjectImportInfo)

        ' Gets a collection of object for reading properties by reflection
        ' A collection of object for reading properties info by reflection
        Protected Overrides ReadOnly Property PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo) = New List(Of IJsonProperyReflectionReadInfo) From {
            New JsonProperyReflectionReadInfo(Of String)("Name", "name"),
             New JsonProperyReflectionReadInfo(Of String)("Description", "description")
        }

    End Class


    ''' <summary>
    ''' IP2 Multi Sensor Object import information
    ''' </summary>
    <ObjectJsonReaderAttribute(GetType(IP2MultiSensorObjectImportInfoJsonReader))>
    Public Class IP2MultiSensorObjectImportInfo

        Inherits KeyBasedResourceImportInfo
        Implements IReadableObject


        Public Sub New(key As String)
            MyBase.New(key)
        End Sub

    End Class

    ''' <summary>
    ''' Imports a single sensor input of one multi-sensor module. ModuleNumber has to be assigned
    ''' before any list or read, because it becomes the moduleId of every request.
    ''' </summary>
    Public Class IP2MultiSensorObjectImportHandler

        Inherits IP2ResourceImportHandler

        ''' <summary>
        ''' Module number
        ''' </summary>
        Public Property ModuleNumber As Integer = -1


        Public Overrides ReadOnly Property ImportedObjectType As Type
            Get
                Return GetType(IP2MultiSensorBacnetObjectResource)
            End Get
        End Property

        Public Overrides ReadOnly Property ImportInfoType As Type
            Get
                Return GetType(IP2MultiSensorObjectImportInfo)
            End Get
        End Property

        Protected Overrides ReadOnly Property ListRequestName As String
            Get
                Return "ListMultiSensorInputs"
            End Get
        End Property

        Protected Overrides ReadOnly Property ReadRequestName As String
            Get
                Return "ReadMultiSensorInput"
            End Get
        End Property

        Public Sub New(project As Model.Project)
            MyBase.New(project)

        End Sub

        ' A dictionary of formating parameters
        Protected Overrides Function GetRequestFormatParameters(resquestName As String) As Dictionary(Of String, Platforms.IP2.DeviceTemplates.ComponentFormatParameter)
            Dim parameters = MyBase.GetRequestFormatParameters(resquestName)

            Select Case resquestName
                ' Both requests need the module id in their address. Any other request name throws
                ' rather than being sent without it.
                Case ListRequestName, ReadRequestName

                    'Add Module in url
                    parameters.Add("moduleId", New Platforms.IP2.DeviceTemplates.ComponentFormatParameter(CStr(ModuleNumber)))

                Case Else

                    Throw New InvalidOperationException($"Unexpected request named '{resquestName}'.")

            End Select


            Return parameters
        End Function


        ' true if the resource is supported by this handler; otherwise, false
        Protected Overrides Function IsResourceSupported(res As ResourceUsageInfo) As Boolean
            If Not MyBase.IsResourceSupported(res) Then
                Return False
            End If

            ' make sure it's a resource on the right module
            Dim modNum = TryCast(res, IP2MultiSensorBacnetObjectResource)?.GetModuleNumber()
            Return modNum = ModuleNumber

        End Function


        ''' <summary>
        ''' The key is not stored on the resource. It is the device representation of the input
        ''' type, so two inputs of the same type on one module would give the same key. False is
        ''' returned only for resources of another type.
        ''' </summary>
        Public Overrides Function TryGetResourceKey(res As ResourceUsageInfo, ByRef key As String) As Boolean
            Dim info As IP2MultiSensorBacnetObjectResource = TryCast(res, IP2MultiSensorBacnetObjectResource)
            If info Is Nothing Then
                Return False
            End If

            key = IP2MultiSensorBacnetObjectResource.GetInputTypeEnumDeviceRepresentation(info.InputType.Value)

            Return True
        End Function


        ' Set the key of the resource identifier
        Protected Overrides Sub SetResourceKey(res As ResourceUsageInfo, key As String)
            ' The key follows from the input type, so the only key accepted is the one already
            ' matching. Any other key throws.
            If Not IsResourceKeyEqualTo(res, key) Then
                Throw New InvalidOperationException($"Resource of type '{(res)?.GetType().FullName}' cannot have its key changed")
            End If
        End Sub


        ' The deduced request address
        Protected Overrides Function GetResourceRequestAbsoluteUri(importInfo As IResourceImportInfo, requestName As String) As String
            ' Only the read request addresses a single input. The list request has no input type
            ' to put in the address.
            If Not String.Equals(requestName, ReadRequestName) Then
                Dim resDisplayName = Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(ImportedObjectType)
                Throw New ArgumentException($"Only expecting to return resource URI from {resDisplayName} '{ReadRequestName}' request.", NameOf(requestName))
            End If

            ' Setup import specific parameters
            Dim parameters = GetRequestFormatParameters(requestName)
            ' The import info key is the input type representation from TryGetResourceKey, and it
            ' fills inputType next to moduleId. The CType throws InvalidCastException for import
            ' info that does not implement IKeyBasedIdentification.
            parameters.Add("inputType",
                           New Platforms.IP2.DeviceTemplates.ComponentFormatParameter(CType(importInfo, IKeyBasedIdentification).Key))

            ' Get / load the template
            Dim template As String = Platforms.IP2.DeviceTemplates.DeviceRestComponent.GetComponentRequestFromName(Project.DevicePlatform, "BacnetMultiSensorObject", requestName).Uri

            ' Return formatted template URI as an absolute URI
            Return Platforms.IP2.DeviceTemplates.DeviceRestComponent.MakeAbsoluteUri(Platforms.IP2.DeviceTemplates.DeviceRestComponent.FormatParameters(template, parameters))
        End Function

        ''' <summary>
        ''' Inputs are imported into the existing resources of their module by ImportModuleInputs,
        ''' so no temporary resource is created there. Calling this throws.
        ''' </summary>
        Protected Overrides Function CreateTemporaryResourceForReading(importInfo As IResourceImportInfo, resIndex As Integer) As Model.Configuration.AdvancedConfigurableResource
            Throw New NotImplementedException($"This method should not be called. The {NameOf(IP2MultiSensorImportHandler)} should never have to rely on a temporary resource.")
        End Function


    End Class


    ''' <summary>
    ''' IP2 MultiSensor Network Import handler
    ''' </summary>
    Public Class IP2MultiSensorImportHandler

        Inherits IP2ResourceImportHandler

        ''' <summary>
        ''' Gets the type of objects imported by the handler
        ''' </summary>
        ''' <value>A <see cref="Type"/> object as the type of objects imported by the handler</value>
        Public Overrides ReadOnly Property ImportedObjectType As Type
            Get
                ' Imports a multi-sensor module, then each of its inputs through a separate input
                ' handler.
                Return GetType(IP2MultiSensorResource)
            End Get
        End Property

        ''' <summary>
        ''' Gets the type of import information expected by the handler
        ''' </summary>
        ''' <value>A <see cref="Type"/> Object as the type of import information expected by the handler</value>
        Public Overrides ReadOnly Property ImportInfoType As Type
            Get
                Return GetType(IP2MultiSensorImportInfo)
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of request to list network resources
        ''' </summary>
        ''' <value>The name of a request to list network resources</value>
        Protected Overrides ReadOnly Property ListRequestName As String
            Get
                Return "List"
            End Get
        End Property


        ''' <summary>
        '''   Gets the name of request to read a network resource
        ''' </summary>
        ''' <value>The name of a request to read a network resource</value>
        Protected Overrides ReadOnly Property ReadRequestName As String
            Get
                Return "Read"
            End Get
        End Property

        ''' <summary>
        ''' Create a new instance of MultiSensor import handler
        ''' </summary>
        ''' <param name="project">The project into which the data will be imported</param>
        Public Sub New(project As Project)
            MyBase.New(project)

        End Sub

        ''' <summary>
        ''' Import given <paramref name="importInfo"/> into the given resource model <paramref name="res"/>.
        ''' </summary>
        ''' <param name="importInfo">The import info to import</param>
        ''' <param name="res">The resource model to which import info should be imported into</param>
        Protected Overrides Sub InternalImportIntoResource(importInfo As IResourceImportInfo, res As AdvancedConfigurableResource)
            ' Import MultiSensor information
            MyBase.InternalImportIntoResource(importInfo, res)

            'import module inputs

            ImportModuleInputs(CType(res, IP2MultiSensorResource))

        End Sub


        ''' <summary>
        ''' Runs after the module's own import. A failure on one input throws and leaves the
        ''' following inputs not imported.
        ''' </summary>
        Private Sub ImportModuleInputs(moduleResource As IP2MultiSensorResource)

            'create importhandler for multi sensor object resource
            Dim ioImportHandler As New IP2MultiSensorObjectImportHandler(Project)
            ' Index is zero-based, while request module numbers start at 1. For example, the
            ' module at Index 0 is requested with moduleId "1".
            ioImportHandler.ModuleNumber = moduleResource.Index + 1

            ' Inputs come from the module resource itself, not from a list request, so only inputs
            ' already present on the module are imported.
            For Each ioResource In moduleResource.GetModuleInputResources()
                Dim inputResourceKey As String = Nothing
                ' TryGetResourceKey fails only for a resource that is not an
                ' IP2MultiSensorBacnetObjectResource.
                If Not ioImportHandler.TryGetResourceKey(ioResource, inputResourceKey) Then
                    'this is weird, this resource has just been taken from the device...
                    Throw New InvalidOperationException($"Fail to retrieve '{moduleResource.Name}' ({moduleResource.GetDefaultNameToDisplay()}) {EnumTools.GetEnumMemberDescription(GetType(IPMultiSensorInputType), ioResource.InputType.Value)} key.")
                End If

                'get import info, ip2 uses resource key as original id to identify which object to import
                Dim ioImportInfo As IResourceImportInfo = ioImportHandler.CreateResourceImportInfo(inputResourceKey)

                ' note - attributes are imported with import info and handler
                ioImportHandler.ImportIntoResource(ioImportInfo, ioResource, False)
            Next
        End Sub

    End Class

    ''' <summary>
    ''' IP2 MultiSensor import information
    ''' </summary>
    <ObjectJsonReaderAttribute(GetType(IP2MultiSensorImportInfoJsonReader))>
    Public Class IP2MultiSensorImportInfo
        Inherits NumberBasedResourceImportInfo
        Implements IReadableObject

        ''' <summary>
        ''' Create a new instance for <see cref="IP2MultiSensorImportInfo"/>.
        ''' </summary>
        ''' <param name="number">The resource number</param>
        Public Sub New(number As Integer)
            ' The number identifies the module, unlike its inputs, which are identified by a key.
            MyBase.New(number)
        End Sub

    End Class

    ''' <summary>
    ''' Provides a JSON object reader for <see cref="IP2MultiSensorImportInfo"/>
    ''' </summary>
    Public Class IP2MultiSensorImportInfoJsonReader

        Inherits GenericJsonReflectionReader(Of IP2MultiSensorImportInfo)

        Protected Overrides ReadOnly Property PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo) = New List(Of IJsonProperyReflectionReadInfo) From {
            New JsonProperyReflectionReadInfo(Of String)("Name", "name"),
            New JsonProperyReflectionReadInfo(Of String)("Description", "description")
        }

    End Class

End Namespace
