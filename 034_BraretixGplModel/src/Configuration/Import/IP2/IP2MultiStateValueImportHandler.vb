' Sets up the IP2 resource import for BACnet multi-state values by naming the resource and import
' info types and the ListBacnet and ReadBacnet requests; it adds no import steps beyond the base
' class.
Imports Braretix.Gpl.Model.Configuration.IP2

Namespace Configuration.Import.IP2
  Public Class IP2MultiStateValueImportHandler
    Inherits IP2ResourceImportHandler

#Region "Constructor"

    Public Sub New(ByVal project As Project)

      MyBase.New(project)

    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property ImportedObjectType As System.Type
      Get
        Return GetType(IP2BacnetMultiStateValueResource)
      End Get
    End Property

    Public Overrides ReadOnly Property ImportInfoType As System.Type
      Get
        Return GetType(IP2MultiStateValueImportInfo)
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

  End Class
End Namespace
