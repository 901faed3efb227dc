' Imports the hardware outputs of one BACnet IO module from the device's REST interface. It works
' like the hardware input handler but uses the "BacnetHardwareOutput" component. ModuleNumber
' supplies "moduleId" to the list and read requests and limits supported resources to that module,
' and the import info Number becomes "hardwareId" in the read URI. The floating output handler
' creates one of these handlers for each open or close output it imports.
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Network.Data.Rest.Requests

Namespace Configuration.Import.IP2

  Public Class IP2BacnetHardwareOutputImportHandler
    Inherits IP2ResourceImportHandler

#Region "Properties"

#Region "ModuleNumber"

    ''' <summary>
    ''' Default -1. The floating output handler sets this to its own module number when it creates
    ''' this handler.
    ''' </summary>
    Public Property ModuleNumber As Integer = -1

#End Region

#Region "IResourceImportHandler"

    Public Overrides ReadOnly Property ImportedObjectType As System.Type
      Get
        Return GetType(IP2BacnetHardwareOutputResource)
      End Get
    End Property

    Public Overrides ReadOnly Property ImportInfoType As System.Type
      Get
        Return GetType(IP2BacnetHardwareOutputImportInfo)
      End Get
    End Property

    Protected Overrides ReadOnly Property ListRequestName As String
      Get
        Return "ListHardwareIOs"
      End Get
    End Property

    Protected Overrides ReadOnly Property ReadRequestName As String
      Get
        Return "ReadHardwareIO"
      End Get
    End Property

#End Region

#End Region

#Region "Constructors"

    Public Sub New(project As Project)
      MyBase.New(project)
    End Sub

#End Region

#Region "Methods"

#Region "Protected"

    Protected Overrides Function GetRequestFormatParameters(resquestName As String) As Dictionary(Of String, ComponentFormatParameter)
      Dim requestFormatParams As Dictionary(Of String, ComponentFormatParameter) = MyBase.GetRequestFormatParameters(resquestName)

      Select Case resquestName
        ' Both hardware IO requests are scoped to the module, and any other name throws
        ' InvalidOperationException.
        Case ListRequestName, ReadRequestName
          requestFormatParams.Add("moduleId", New ComponentFormatParameter(CStr(Me.ModuleNumber)))
        Case Else
          Throw New InvalidOperationException($"Unexpected request named '{resquestName}'.")
      End Select

      Return requestFormatParams
    End Function

    Protected Overrides Function IsResourceSupported(res As ResourceUsageInfo) As Boolean
      If Not MyBase.IsResourceSupported(res) Then
        Return False
      End If

      ' Outputs of other modules, and resources that are not hardware outputs, give False.
      Return TryCast(res, IP2BacnetHardwareOutputResource)?.GetModuleNumber() = Me.ModuleNumber
    End Function

    Protected Overrides Function GetResourceRequestAbsoluteUri(importInfo As IResourceImportInfo, requestName As String) As String
      ' The list request has no per-output URI, so only the read request name is accepted.
      If Not String.Equals(requestName, ReadRequestName) Then
        Dim resourceName As String = ResourceManager.GetResourceDisplayName(Me.ImportedObjectType)
        Throw New ArgumentException($"Only expecting to return resource URI from {resourceName} '{ReadRequestName}' request.", NameOf(requestName))
      End If

      Dim requestFormatParams As Dictionary(Of String, ComponentFormatParameter) = Me.GetRequestFormatParameters(requestName)
      ' For example, Number 4 on module 1 fills hardwareId "4" next to moduleId "1" in the read
      ' URI.
      requestFormatParams.Add("hardwareId", New ComponentFormatParameter(CStr(DirectCast(importInfo, NumberBasedResourceImportInfo).Number)))
      Dim request As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromName(DirectCast(Me.Project.DevicePlatform, IP2Platform), "BacnetHardwareOutput", requestName)

      Return DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(request.Uri, requestFormatParams))
    End Function

    Protected Overrides Function CreateTemporaryResourceForReading(importInfo As IResourceImportInfo, resIndex As Integer) As AdvancedConfigurableResource
      ' Any call throws NotImplementedException.
      Throw New NotImplementedException($"This method should not be called. The {NameOf(IP2BacnetHardwareOutputImportHandler)} should never have to rely on a temporary resource.")
    End Function

#End Region

#End Region

  End Class

End Namespace
