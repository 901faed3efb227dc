' Describes one BACnet hardware output to import, identified by number. The ObjectJsonReader
' attribute pairs it with a reflection reader that fills Name from the JSON key "name" and
' Description from "description".
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.Import.IP2
  <ObjectJsonReader(GetType(IP2BacnetHardwareOutputImportInfoJsonReader))>
  Public Class IP2BacnetHardwareOutputImportInfo
    Inherits NumberBasedResourceImportInfo
    Implements IReadableObject

#Region "Constructor"

    Public Sub New(ByVal number As Integer)
      MyBase.New(number)

    End Sub

#End Region

  End Class

  Public Class IP2BacnetHardwareOutputImportInfoJsonReader
    Inherits GenericJsonReflectionReader(Of IP2BacnetHardwareOutputImportInfo)

#Region "Fields"

    ''' <summary>
    ''' Returned as is by PropertyReflectionReadInfos for the reflection reader base; each entry
    ''' pairs a property name with the JSON key it is read from.
    ''' </summary>
    Private _PropertyReflectionReadInfos As New List(Of IJsonProperyReflectionReadInfo) From
            {
                New JsonProperyReflectionReadInfo(Of String)("Name", "name"),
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
