' Imports a BACnet IO module into its resource and then imports the module's hardware inputs,
' hardware outputs and floating outputs, each through its own handler. InternalImportIntoResource
' runs the base import first, then resolves the module id from the module type id, then runs the
' three child imports in fixed order. Each child handler gets a module number equal to the
' module's zero-based Index plus one. Inputs or outputs the device answers with HTTP 404 are
' skipped. Floating outputs are instead driven by the device's listing and created locally when
' absent.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Network.Data.Rest
Imports System.Net

Namespace Configuration.Import.IP2
  Public Class IP2BacnetIOModuleImportHandler
    Inherits IP2ResourceImportHandler

#Region "Constructor"

    Public Sub New(ByVal project As Project)

      MyBase.New(project)

    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property ImportedObjectType As System.Type
      Get
        Return GetType(IP2BacnetIOModuleResource)
      End Get
    End Property

    Public Overrides ReadOnly Property ImportInfoType As System.Type
      Get
        Return GetType(IP2BacnetIOModuleImportInfo)
      End Get
    End Property

    ''' <summary>
    ''' Modules use the plain List and Read request names, while the PID, multi-state value and
    ''' notification class handlers use ListBacnet and ReadBacnet.
    ''' </summary>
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

#Region "Methods"

    Protected Overrides Sub InternalImportIntoResource(ByVal importInfo As IResourceImportInfo, ByVal res As AdvancedConfigurableResource)

      MyBase.InternalImportIntoResource(importInfo, res)

      ' These casts throw InvalidCastException if the base passes any info or resource of another
      ' type.
      Dim concreteImportInfo As IP2BacnetIOModuleImportInfo = CType(importInfo, IP2BacnetIOModuleImportInfo)
      Dim moduleResource As IP2BacnetIOModuleResource = CType(res, IP2BacnetIOModuleResource)

      SetModuleId(concreteImportInfo, moduleResource)
      ImportModuleHardwareInputs(moduleResource)
      ImportModuleHardwareOutputs(moduleResource)
      ImportModuleFloatingOutputs(moduleResource)

    End Sub

    ''' <summary>
    ''' Uses the configured module type id and falls back to the discovered one when the configured
    ''' id is null or empty. The chosen id is then matched case-insensitively against the ModelType
    ''' of the modules the IP platform supports. If neither id is set, or no supported module
    ''' matches, the id stays 0. For example, an empty configured id with a discovered id present
    ''' uses the discovered one.
    ''' </summary>
    Private Sub SetModuleId(ByVal importInfo As IP2BacnetIOModuleImportInfo, ByVal moduleResource As IP2BacnetIOModuleResource)

      ' CType throws if the project's DevicePlatform is not an IPPlatform.
      Dim supportedModules As List(Of BacnetIPIOModuleInfo) = BacnetIPIOModuleManager.GetSupportedIOModules(CType(Me.Project.DevicePlatform, IPPlatform), moduleResource.GetSelectableModuleSource)
      Dim concretModuleInfo As BacnetIPIOModuleInfo = Nothing
      Dim moduleId As Integer = 0
      Dim moduleTypeId As String = String.Empty
      If Not String.IsNullOrEmpty(importInfo.ConfiguredModuleTypeId) Then
        moduleTypeId = importInfo.ConfiguredModuleTypeId
      ElseIf Not String.IsNullOrEmpty(importInfo.DiscoveredModuleTypeId) Then
        moduleTypeId = importInfo.DiscoveredModuleTypeId
      End If
      If Not String.IsNullOrEmpty(moduleTypeId) Then
        concretModuleInfo = supportedModules.FirstOrDefault(Function(m As BacnetIPIOModuleInfo) String.Equals(m.ModelType, moduleTypeId, StringComparison.InvariantCultureIgnoreCase))
        If concretModuleInfo IsNot Nothing Then
          moduleId = concretModuleInfo.Id
        End If
      End If

      ' The value is always written, so an earlier module id is replaced by 0 when no match is
      ' found.
      moduleResource.ModuleId.FastSetValue(moduleId)

    End Sub

    ''' <summary>
    ''' One handler serves every input of the module. Each input's import info is built from its
    ''' hardware id, and the module number is Index plus one, so the module at index 0 is module 1.
    ''' </summary>
    Private Sub ImportModuleHardwareInputs(ByVal moduleResource As IP2BacnetIOModuleResource)

      Dim importHandler As New IP2BacnetHardwareInputImportHandler(Me.Project)
      importHandler.ModuleNumber = moduleResource.Index + 1

      For Each concreteInput As IP2BacnetHardwareInputResource In moduleResource.GetInputResources

        Dim inputImportInfo As IResourceImportInfo = importHandler.CreateResourceImportInfo(concreteInput.GetHardwareId)
        ' A REST 404 is swallowed so that one input missing on the device does not stop the rest;
        ' any other exception is rethrown unchanged.
        Try
          importHandler.ImportIntoResource(inputImportInfo, concreteInput, False)
        Catch ex As Requests.RestRequestException When ex.Response?.StatusCode = HttpStatusCode.NotFound
        Catch ex As Exception
          Throw
        End Try

      Next 'concreteInput

    End Sub

    ''' <summary>
    ''' Mirrors the input import, including the module number of Index plus one and the skipping of
    ''' 404 responses per output.
    ''' </summary>
    Private Sub ImportModuleHardwareOutputs(ByVal moduleResource As IP2BacnetIOModuleResource)

      Dim importHandler As New IP2BacnetHardwareOutputImportHandler(Me.Project)
      importHandler.ModuleNumber = moduleResource.Index + 1

      For Each concreteOutput As IP2BacnetHardwareOutputResource In moduleResource.GetOutputResources

        Dim outputImportInfo As IResourceImportInfo = importHandler.CreateResourceImportInfo(concreteOutput.GetHardwareId)
        Try
          importHandler.ImportIntoResource(outputImportInfo, concreteOutput, False)
        Catch ex As Requests.RestRequestException When ex.Response?.StatusCode = HttpStatusCode.NotFound
        Catch ex As Exception
          Throw
        End Try

      Next 'concreteOutput

    End Sub

    ''' <summary>
    ''' Unlike inputs and outputs, the loop walks the floating outputs listed by the device. Each
    ''' listed entry is matched by floating id against the module's existing floating outputs, and a
    ''' new resource is created when none matches.
    ''' </summary>
    Private Sub ImportModuleFloatingOutputs(ByVal moduleResource As IP2BacnetIOModuleResource)

      ' OfType drops any floating output not of the IP2 type, and copying into a List lets newly
      ' created resources join the later matches.
      Dim floatingOuputs As List(Of IP2BacnetFloatingOutputResource) = moduleResource.GetFloatingOutputResources().OfType(Of IP2BacnetFloatingOutputResource)().ToList()
      Dim importHandler As New IP2BacnetFloatingOutputImportHandler(Me.Project) With {.ImportOpenAndCloseOutput = False}
      importHandler.ModuleNumber = moduleResource.Index + 1

      For Each singleImportInfo As IP2BacnetFloatingOutputImportInfo In importHandler.ListObjects()

        Dim singleFloatingOutput As IP2BacnetFloatingOutputResource = floatingOuputs.FirstOrDefault(Function(f As IP2BacnetFloatingOutputResource) f.GetFloatingId() = singleImportInfo.Number)
        If singleFloatingOutput Is Nothing Then
          singleFloatingOutput = CType(moduleResource.CreateFloatingOutputResource(), IP2BacnetFloatingOutputResource)
          ' A newly created resource may not carry the listed number. Its index is then set to
          ' ModuleNumber * 100 plus the info's Index, so module number 2 with index 3 gives 203.
          If singleFloatingOutput.GetFloatingId() <> singleImportInfo.Number Then
            'The resource number based on module number and floating output index
            Dim singleResourceNumber As Integer = importHandler.ModuleNumber * 100 + singleImportInfo.Index
            singleFloatingOutput.ChangeIndex(singleResourceNumber)
          End If
          ' Added to the local list so a later entry with the same number reuses this resource
          ' instead of creating another.
          floatingOuputs.Add(singleFloatingOutput)
        End If
        ' There is no 404 handling here, so any failure importing a floating output propagates to
        ' the caller.
        importHandler.ImportIntoResource(singleImportInfo, singleFloatingOutput, False)

      Next 'singleImportInfo

    End Sub

#End Region

  End Class
End Namespace
