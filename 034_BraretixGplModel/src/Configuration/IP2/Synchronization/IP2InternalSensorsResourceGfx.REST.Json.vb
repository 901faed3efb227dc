' Reads JSON for internal sensor resources through the Gfx configurable reader, except for the
' configuration part.
Imports Braretix.Shared.Json
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
  Public Class IP2InternalSensorsResourceGfxJsonReader
    Inherits IP2GfxConfigurableResourceJsonReader

    Public Overloads Property ObjectToRead As IP2InternalSensorsResource
      Get
        Return DirectCast(MyBase.ObjectToRead, IP2InternalSensorsResource)
      End Get
      Set(value As IP2InternalSensorsResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As System.Type) As Boolean
      Return GetType(IP2InternalSensorsResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' This empty override ignores the configuration node the base reader passes in, so the
    ''' resource keeps its current configuration values.
    ''' </summary>
    Protected Overrides Sub ReadConfigration(node As JToken)
    End Sub

  End Class
End Namespace
