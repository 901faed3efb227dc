' Imports a BACnet PID object through the ListBacnet and ReadBacnet requests, then imports its
' input, setpoint and output analog values into their own resources. Each of the three
' sub-resources that exists is read with a fresh analog value handler. An HTTP 404 for one of them
' is ignored so the others still import.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Network.Data.Rest
Imports System.Net

Namespace Configuration.Import.IP2
  Public Class IP2BacnetPidImportHandler
    Inherits IP2ResourceImportHandler

#Region "Constructor"

    Public Sub New(ByVal project As Project)

      MyBase.New(project)

    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property ImportedObjectType As System.Type
      Get
        Return GetType(IP2BacnetPidResource)
      End Get
    End Property

    Public Overrides ReadOnly Property ImportInfoType As System.Type
      Get
        Return GetType(IP2BacnetPidImportInfo)
      End Get
    End Property

    Protected Overrides ReadOnly Property ListRequestName As String
      Get
        Return "ListBacnet"
      End Get
    End Property

    Protected Overrides ReadOnly Property ReadRequestName As String
      Get
        Return "ReadBacnet"
      End Get
    End Property
#End Region

    Protected Overrides Sub InternalImportIntoResource(ByVal importInfo As IResourceImportInfo, ByVal res As AdvancedConfigurableResource)
      MyBase.InternalImportIntoResource(importInfo, res)
      Dim pidResource As IP2BacnetPidResource = CType(res, IP2BacnetPidResource)
      ' CType turns Nothing into Nothing, which is skipped below. A sub-resource of another type
      ' makes the cast throw.
      ImportPidAnalogValueResource(CType(pidResource.GetInputResource(), IP2BacnetPidAnalogValueResource))
      ImportPidAnalogValueResource(CType(pidResource.GetSetpointResource(), IP2BacnetPidAnalogValueResource))
      ImportPidAnalogValueResource(CType(pidResource.GetOutputResource(), IP2BacnetPidAnalogValueResource))
    End Sub


    Private Sub ImportPidAnalogValueResource(ByVal pidAnalogValueResource As IP2BacnetPidAnalogValueResource)
      If pidAnalogValueResource IsNot Nothing Then
        Dim pidAnalogValueImportHandler As New IP2BacnetPidAnalogValueImportHandler(Me.Project)
        ' The number is one-based, so a resource with Index 0 is imported as number 1.
        Dim pidAnalogValueImportInfo As New IP2BacnetPidAnalogValueImportInfo(pidAnalogValueResource.Index + 1)
        Try
          pidAnalogValueImportHandler.ImportIntoResource(pidAnalogValueImportInfo, pidAnalogValueResource, False)
        Catch ex As Requests.RestRequestException When ex.Response?.StatusCode = HttpStatusCode.NotFound
        Catch ex As Exception
          Throw
        End Try
      End If
    End Sub

  End Class
End Namespace
