' Describes one notification class to import, identified by number. The ObjectJsonReader attribute
' binds it to a reflection reader that fills Name from "object-name" and Description from
' "description".
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.Import.IP2
  <ObjectJsonReader(GetType(IP2NotificationClassImportInfoJsonReader))>
  Public Class IP2NotificationClassImportInfo
    Inherits NumberBasedResourceImportInfo
    Implements IReadableObject

#Region "Constructor"

    Public Sub New(ByVal number As Integer)
      MyBase.New(number)

    End Sub

#End Region

  End Class

  Public Class IP2NotificationClassImportInfoJsonReader
    Inherits GenericJsonReflectionReader(Of IP2NotificationClassImportInfo)

#Region "Fields"

    ''' <summary>
    ''' Each entry pairs a property name with the JSON key it is read from;
    ''' PropertyReflectionReadInfos returns this list unchanged.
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
