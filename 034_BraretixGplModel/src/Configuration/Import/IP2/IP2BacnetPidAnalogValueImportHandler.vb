' Configures the shared IP2 resource import for BACnet PID analog values by overriding four
' properties: the resource type to produce, its import-info type, and the names of the list and
' read requests used by the inherited import logic.
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace Configuration.Import.IP2
  ''' <summary>
  ''' Imports the input, setpoint and output values of a PID loop through the BACnet read request.
  ''' </summary>
  Public Class IP2BacnetPidAnalogValueImportHandler
    Inherits IP2ResourceImportHandler

#Region "Constructor"

    Public Sub New(ByVal project As Project)

      MyBase.New(project)

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' This type and the one from ImportInfoType form a pair; nothing here checks that they match.
    ''' </summary>
    Public Overrides ReadOnly Property ImportedObjectType As System.Type
      Get
        Return GetType(IP2BacnetPidAnalogValueResource)
      End Get
    End Property

    Public Overrides ReadOnly Property ImportInfoType As System.Type
      Get
        Return GetType(IP2BacnetPidAnalogValueImportInfo)
      End Get
    End Property

    ''' <summary>
    ''' Both request names are fixed string literals.
    ''' </summary>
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

  End Class
End Namespace
