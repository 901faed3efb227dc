' Describes one discovered DALI control gear as a set of plain string properties, filled from JSON
' by the reader named in its attribute. All start as empty strings except LightPort, which starts
' as "N/A" until a value is read.
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectRead
Imports Braretix.Network.Data
Imports NLog

Namespace Configuration.IP2

  <ObjectJsonReader(GetType(IP2DaliControlGearInfoJsonReader))>
  Public Class IP2DaliControlGearInfo
    Implements IReadableObject

#Region "Properties"

    Public Property Key As String = String.Empty

    Public Property Name As String = String.Empty
    Public Property LightPort As String = "N/A"
    Public Property Description As String = String.Empty
    Public Property GlobalTradeItemNumber As String = String.Empty
    Public Property IdentificationNumber As String = String.Empty
    Public Property Parts As String = String.Empty

    Public ReadOnly Property Logger As Logger = LogManager.GetLogger("Model.Discovery.IP2")

#End Region
  End Class

End Namespace
