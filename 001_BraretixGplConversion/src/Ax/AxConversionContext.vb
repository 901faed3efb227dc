Imports System.Xml
Imports Braretix.Network.Data.Units

Namespace Ax

    ''' <summary>
    ''' Context for converting one Niagara AX station (its XML). The station's units are the units
    ''' named in its facets that the rules' "TridiumUnits" table ties to an engineering unit.
    ''' </summary>
    Public Class AxConversionContext
        Inherits ConversionContext

        Private Const UnitsMarker As String = "units=u:"

        Private ReadOnly m_TridiumUnitsByName As New Dictionary(Of String, AxTridiumUnit)

        Public ReadOnly Property Document As XmlDocument

        Public ReadOnly Property TridiumUnitsById As New Dictionary(Of EngineeringUnits, AxTridiumUnit)

        Public Sub New(ByVal manager As Conversion.Rules.ConversionManager, ByVal document As XmlDocument, ByVal target As Braretix.Network.Data.MeasurementSystem, ByVal xmlRules As String)
            MyBase.New(manager, target, xmlRules)
            Me.Document = document
            Me.LoadTridiumUnits()
        End Sub

        ''' <summary>
        ''' Nothing for a name the station does not use or the table does not know.
        ''' </summary>
        Public Function GetTridiumUnit(ByVal name As String) As AxTridiumUnit
            Dim unit As AxTridiumUnit = Nothing
            If name IsNot Nothing Then m_TridiumUnitsByName.TryGetValue(name, unit)
            Return unit
        End Function

        Private Sub LoadTridiumUnits()
            ' Tridium unit name -> engineering unit id, from the rules.
            Dim ids As New Dictionary(Of String, EngineeringUnits)
            Dim rules As New XmlDocument()
            rules.LoadXml(Me.XmlRules)
            For Each node As XmlNode In rules.SelectNodes("Configuration/TridiumUnits/Unit")
                ids(Braretix.Shared.Xml.XmlTools.GetAttributeValue("name", node)) = CType(CInt(Braretix.Shared.Xml.XmlTools.GetAttributeValue("id", node)), EngineeringUnits)
            Next

            For Each facets As XmlAttribute In Me.Document.SelectNodes(String.Format("//p/@v[contains(., '{0}')]", UnitsMarker))
                ' "units=u:fahrenheit;°F;(K);*0.5555555555555556+255.37222222222223;|..." gives
                ' the name, the symbol, the dimension and the scale/offset to the SI unit.
                Dim fields() As String = facets.Value.Substring(facets.Value.IndexOf(UnitsMarker) + UnitsMarker.Length).Split("|"c)(0).Split(";"c)
                Dim name As String = fields(0)
                If m_TridiumUnitsByName.ContainsKey(name) OrElse Not ids.ContainsKey(name) Then Continue For

                Dim scale As Double = 1
                Dim offset As Double = 0
                If fields.Length > 3 Then ParseScale(fields(3), scale, offset)
                Dim unit As New AxTridiumUnit(UnitsManager.GetUnit(ids(name)), name, If(fields.Length > 1, fields(1), name), scale, offset)
                m_TridiumUnitsByName.Add(name, unit)
                If Not Me.TridiumUnitsById.ContainsKey(unit.Id) Then Me.TridiumUnitsById.Add(unit.Id, unit)
            Next
        End Sub

        ''' <summary>
        ''' Reads "*2-3" (scale 2, offset -3), "+5" (offset 5) or "" (scale 1, offset 0).
        ''' </summary>
        Private Shared Sub ParseScale(ByVal text As String, ByRef scale As Double, ByRef offset As Double)
            Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim offsetText As String = text
            If text.StartsWith("*") Then
                Dim index As Integer = text.IndexOfAny(New Char() {"+"c, "-"c}, 2)
                Dim scaleText As String = If(index < 0, text.Substring(1), text.Substring(1, index - 1))
                offsetText = If(index < 0, String.Empty, text.Substring(index))
                scale = Double.Parse(scaleText, culture)
            End If
            If offsetText.Length > 0 Then offset = Double.Parse(offsetText, culture)
        End Sub

    End Class

End Namespace
