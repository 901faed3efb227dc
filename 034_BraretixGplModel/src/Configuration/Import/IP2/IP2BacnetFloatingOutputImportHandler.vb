' Imports the floating outputs of one BACnet IO module from the device's REST interface into the
' project. ModuleNumber ties the handler to a module. It feeds the "moduleId" URI parameter, the
' module lookup, the support filter and the resource index, and each floating output is found or
' created under that module's resource. When ImportOpenAndCloseOutput is set, the paired open and
' close hardware outputs are then imported through a hardware output handler for the same module.
' A reflection reader fills each output's import info from JSON.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Network.Data.Rest.Requests
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Gpl.Model.Connection.IP
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP2

Namespace Configuration.Import.IP2
  Public Class IP2BacnetFloatingOutputImportHandler
    Inherits IP2ResourceImportHandler

#Region "Properties"

#Region "ModuleNumber"

    ''' <summary>
    ''' Every request, lookup and index below reads this value as is. With the default of -1,
    ''' ModuleIndex becomes -2.
    ''' </summary>
    Public Property ModuleNumber As Integer = -1

#End Region

#Region "ImportOpenAndCloseOutput"

    ''' <summary>
    ''' True to import <see cref="IP2BacnetFloatingOutputResource.DedicatedOpenOutput"/> 
    ''' and <see cref="IP2BacnetFloatingOutputResource.DedicatedCloseOutput"/>
    ''' </summary>
    ''' <remarks>Default value is <see langword="False"/></remarks>
    Public Property ImportOpenAndCloseOutput As Boolean = False

#End Region


#Region "IResourceImportHandler"

    Public Overrides ReadOnly Property ImportedObjectType As System.Type
      Get
        Return GetType(IP2BacnetFloatingOutputResource)
      End Get
    End Property

    Public Overrides ReadOnly Property ImportInfoType As System.Type
      Get
        Return GetType(IP2BacnetFloatingOutputImportInfo)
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

#End Region

    ''' <summary>
    ''' Zero-based form of ModuleNumber, used to fetch the module resource, e.g. module 1 gives
    ''' index 0.
    ''' </summary>
    Protected ReadOnly Property ModuleIndex As Integer
      Get
        Return Me.ModuleNumber - 1
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(project As Project)
      MyBase.New(project)
    End Sub

#End Region

#Region "Methods"

#Region "Protected"

    Protected Function GetModuleResource() As IP2BacnetIOModuleResource
      ' The DirectCast throws if the resource manager returns something other than an
      ' IP2BacnetIOModuleResource.
      Return DirectCast(Me.Project.ResourceManager.GetResourceInfo(GetType(IP2BacnetIOModuleResource), Me.ModuleIndex, True), IP2BacnetIOModuleResource)
    End Function

    Protected Overrides Function GetRequestFormatParameters(requestName As String) As Dictionary(Of String, ComponentFormatParameter)
      Dim requestFormatParams As Dictionary(Of String, ComponentFormatParameter) = MyBase.GetRequestFormatParameters(requestName)

      Select Case requestName
        ' The list and read requests both need the module id. Any other request name throws, so a
        ' new request name has to be added here before it is used.
        Case ListRequestName, ReadRequestName
          requestFormatParams.Add("moduleId", New ComponentFormatParameter(CStr(Me.ModuleNumber)))
        Case Else
          Throw New InvalidOperationException($"Unexpected request named '{requestName}'.")
      End Select

      Return requestFormatParams
    End Function

    Public Overrides Function IsObjectInProject(importInfo As IObjectImportInfo) As Boolean
      Dim floatingOutputImportInfo As IP2BacnetFloatingOutputImportInfo = DirectCast(importInfo, IP2BacnetFloatingOutputImportInfo)

      ' An output counts as already in the project when its floating id equals the import info
      ' Number. Only the outputs of this handler's module are searched.
      Return Me.GetModuleResource().GetFloatingOutputResources().OfType(Of IP2BacnetFloatingOutputResource)().ToList().Any(Function(r) r.GetFloatingId() = floatingOutputImportInfo.Number)
    End Function

    Protected Overrides Function IsResourceSupported(res As ResourceUsageInfo) As Boolean
      If Not MyBase.IsResourceSupported(res) Then
        Return False
      End If

      ' For a resource that is not a floating output, TryCast gives Nothing, and the lifted
      ' comparison turns that into a False return. Floating outputs pass only when their parent
      ' module matches ModuleNumber.
      Return TryCast(res, IP2BacnetFloatingOutputResource)?.GetParentModuleNumber() = Me.ModuleNumber
    End Function

    Protected Overrides Function GetResourceRequestAbsoluteUri(importInfo As IResourceImportInfo, requestName As String) As String
      ' Only the read request maps to a single resource's URI. The list request and any other name
      ' raise ArgumentException.
      If Not String.Equals(requestName, ReadRequestName) Then
        Dim resourceName As String = ResourceManager.GetResourceDisplayName(Me.ImportedObjectType)
        Throw New ArgumentException($"Only expecting to return resource URI from {resourceName} '{ReadRequestName}' request.", NameOf(requestName))
      End If

      Dim requestFormatParams As Dictionary(Of String, ComponentFormatParameter) = Me.GetRequestFormatParameters(requestName)
      ' Adds the floating output number to the module id, so the "BacnetHardwareOutputFloating"
      ' read URI gets both parameters filled in.
      requestFormatParams.Add("floatingId", New ComponentFormatParameter(CStr(DirectCast(importInfo, NumberBasedResourceImportInfo).Number)))
      Dim request As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromName(DirectCast(Me.Project.DevicePlatform, IP2Platform), "BacnetHardwareOutputFloating", requestName)

      Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(request.Uri, requestFormatParams))
    End Function

    Protected Overrides Sub InternalImportIntoResource(importInfo As IResourceImportInfo, res As AdvancedConfigurableResource)
      MyBase.InternalImportIntoResource(importInfo, res)

      ' The open and close outputs are imported after the floating output itself, using the
      ' hardware output resources that the floating output refers to.
      If Me.ImportOpenAndCloseOutput Then
        Dim floatingOutputRes As IP2BacnetFloatingOutputResource = DirectCast(res, IP2BacnetFloatingOutputResource)

        Me.ImportHardwareOutput(DirectCast(floatingOutputRes.GetOpenOutputResource(), IP2BacnetHardwareOutputResource))
        Me.ImportHardwareOutput(DirectCast(floatingOutputRes.GetCloseOutputResource(), IP2BacnetHardwareOutputResource))
      End If
    End Sub

    Protected Overrides Function GetOrCreateResource(index As Integer, ByRef isNew As Boolean) As AdvancedConfigurableResource
      Dim outputModuleResource As IP2BacnetIOModuleResource = Me.GetModuleResource()

      ' The lookup is by Index, the combined value from GetResourceIndexToImport, not by floating
      ' id.
      Dim res As IP2BacnetFloatingOutputResource = DirectCast(outputModuleResource.GetFloatingOutputResources().FirstOrDefault(Function(r) r.Index = index), IP2BacnetFloatingOutputResource)

      If res Is Nothing Then
        res = DirectCast(outputModuleResource.CreateFloatingOutputResource(), IP2BacnetFloatingOutputResource)

        ' A newly created output can get a different index from the module. ChangeIndex aligns it
        ' with the requested index so that later lookups by index find it.
        If res.Index <> index Then
          res.ChangeIndex(index)
        End If

        isNew = True
      Else
        isNew = False
      End If

      Return res
    End Function

    Protected Overrides Function GetResourceIndexToImport(importInfo As IResourceImportInfo) As Integer
      ' Module number times 100 plus the output's own index, e.g. module 3 with index 5 gives 305.
      Return Me.ModuleNumber * 100 + DirectCast(importInfo, IP2BacnetFloatingOutputImportInfo).Index
    End Function

    Private Sub ImportHardwareOutput(hardwareOutputResource As IP2BacnetHardwareOutputResource)
      ' A separate hardware output handler, bound to the same module, imports the output whose
      ' hardware id the resource reports.
      Dim hwOutputImporter As New IP2BacnetHardwareOutputImportHandler(Project) With {.ModuleNumber = Me.ModuleNumber}
      Dim importInfo As IResourceImportInfo = hwOutputImporter.CreateResourceImportInfo(hardwareOutputResource.GetHardwareId())

      Try
        ' A 404 response means the paired hardware output does not exist on the device. That case
        ' is skipped quietly and the resource is left as it is, while every other error is
        ' rethrown below.
        hwOutputImporter.ImportIntoResource(importInfo, hardwareOutputResource, False)

        ' Runs only after a successful import and replaces the imported signal type with
        ' NotAvailable.
        hardwareOutputResource.SignalType.FastSetValue(BacnetIPOutputSignalType.NotAvailable)

      Catch ex As RestRequestException When ex.Response IsNot Nothing AndAlso ex.Response.StatusCode = Net.HttpStatusCode.NotFound
        'it's ok if the target Hw Output does not exist and cannot be imported.

      Catch ex As Exception
        Throw
      End Try
    End Sub

    Protected Overrides Function CreateTemporaryResourceForReading(importInfo As IResourceImportInfo, resIndex As Integer) As AdvancedConfigurableResource
      ' Any call throws NotImplementedException, so the import flow cannot use a temporary
      ' resource for floating outputs.
      Throw New NotImplementedException($"This method should not be called. The {NameOf(IP2BacnetFloatingOutputImportHandler)} should never have to rely on a temporary resource.")
    End Function

#End Region

#End Region

  End Class

  ''' <summary>
  ''' Import info for one floating output, keyed by the Number passed to the constructor. The reader
  ''' named in the attribute fills its properties from the device JSON.
  ''' </summary>
  <ObjectJsonReaderAttribute(GetType(IP2BacnetFloatingOutputImportInfoJsonReader))>
  Public Class IP2BacnetFloatingOutputImportInfo
    Inherits NumberBasedResourceImportInfo
    Implements IReadableObject

#Region "Properties"

#Region "CloseOutput"

    Public Property CloseOutput As Integer

#End Region

#Region "OpenOutput"

    Public Property OpenOutput As Integer

#End Region

#End Region

#Region "Constructors"

    Public Sub New(number As Integer)
      MyBase.New(number)
    End Sub

#End Region

  End Class

  Public Class IP2BacnetFloatingOutputImportInfoJsonReader
    Inherits GenericJsonReflectionReader(Of IP2BacnetFloatingOutputImportInfo)

#Region "Properties"

#Region "Base Implementation"

    ''' <summary>
    ''' Maps each property name to its JSON key, e.g. the "close-output" value is read into
    ''' CloseOutput as an Integer.
    ''' </summary>
    Private _PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo) = New List(Of IJsonProperyReflectionReadInfo) From
      {
        New JsonProperyReflectionReadInfo(Of String)("Name", "name"),
        New JsonProperyReflectionReadInfo(Of String)("Description", "description"),
        New JsonProperyReflectionReadInfo(Of Integer)("CloseOutput", "close-output"),
        New JsonProperyReflectionReadInfo(Of Integer)("OpenOutput", "open-output")
      }

    Protected Overrides ReadOnly Property PropertyReflectionReadInfos As System.Collections.Generic.List(Of IJsonProperyReflectionReadInfo)
      Get
        Return _PropertyReflectionReadInfos
      End Get
    End Property

#End Region

#End Region

  End Class

End Namespace
