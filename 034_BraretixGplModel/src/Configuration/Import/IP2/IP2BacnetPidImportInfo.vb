' Holds the import data for one BACnet PID object, identified by number, and names the JSON reader
' that fills its Name from "object-name" and its Description from "description".
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.Import.IP2
  <ObjectJsonReader(GetType(IP2BacnetPidImportInfoJsonReader))>
  Public Class IP2BacnetPidImportInfo
    Inherits NumberBasedResourceImportInfo
    Implements IReadableObject

#Region "Constructor"

    Public Sub New(ByVal number As Integer)
      MyBase.New(number)

    End Sub

#End Region

  End Class

  Public Class IP2BacnetPidImportInfoJsonReader
    Inherits GenericJsonReflectionReader(Of IP2BacnetPidImportInfo)

#Region "Fields"

    ''' <summary>
    ''' Returned unchanged by PropertyReflectionReadInfos; each entry pairs a property name with its
    ''' JSON key.
    ''' </summary>
    Private _PropertyReflectionReadInfos As New List(Of IJsonProperyReflectionReadInfo) From
            {
                New JsonProperyReflectionReadInfo(Of String)("Name", "object-name"),
                New JsonProperyReflectionReadInfo(Of String)("Description", "description")
            }

#End Region

#Region "Properties"

    Protected Overrides ReadOnly Property PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo)
      Get
        Return _PropertyReflectionReadInfos
      End Get
    End Property

#End Region

  End Class
End Namespace
