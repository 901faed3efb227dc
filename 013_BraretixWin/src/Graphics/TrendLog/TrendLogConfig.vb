' Persists an axis's color and line weight as XML. AxisConfig copies these values to or from an
' AxisInfo and reads them from an element's name, color and lineWeight attributes. It writes them
' either as a new Axis element through an XmlWriter, or by updating the matching element in an
' existing document. ObjectConfigBase holds the name, which only derived classes can set.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Graphics.TrendLog
	Public Class AxisConfig
		Inherits ObjectConfigBase

#Region " Constructor(s)"
		Sub New(name As String, color As KnownColor)
			MyBase.New(name)
			Me.Color = Drawing.Color.FromKnownColor(color)
			' New configurations default to a line weight of 3.
			Me.LineWeight = 3
		End Sub

		Sub New(axis As AxisInfo)
			MyBase.New(axis.Name)
			Me.Color = axis.Color
			Me.LineWeight = axis.Thickness
		End Sub

		''' <summary>
		''' Uses the parameterless base constructor, so Name stays empty until ReadXml sets it.
		''' </summary>
		Sub New(xmlNode As XmlElement)
			Me.ReadXml(xmlNode)
		End Sub
#End Region

#Region " Public Propertie(s)"
		Public Property Color() As Color
		Public Property LineWeight() As Integer
#End Region

#Region " Protected Methode(s)"
		Protected Sub ReadXml(xmlNode As XmlElement)
			MyBase.Name = XmlTools.GetAttributeValue("name", xmlNode)
			Me.Color = TrendLogConfig.ReadColorFromXml(xmlNode, "color")
			' CInt converts the attribute text; text that is not numeric throws.
			Me.LineWeight = CInt(XmlTools.GetAttributeValue("lineWeight", xmlNode))
		End Sub
#End Region

#Region " Public Methode(s)"
		Public Sub WriteXml(writer As XmlWriter)

			writer.WriteStartElement("Axis")
			writer.WriteAttributeString("name", MyBase.Name)
			TrendLogConfig.WriteColorToXml(writer, Me.Color, "color")
			writer.WriteAttributeString("lineWeight", CStr(Me.LineWeight))
			writer.WriteEndElement()
		End Sub

		''' <summary>
		''' Matches existing Axis elements by name, ignoring case, so "Temp" updates an element
		''' named "TEMP". The first match wins. With no match, a new element is appended to node.
		''' </summary>
		Public Sub WriteXml(doc As XmlDocument, node As XmlElement, list As XmlNodeList)
			Dim axisNode As XmlElement = Nothing
			For Each element As XmlElement In list
				If MyBase.Name.ToLower.Equals(element.GetAttribute("name").ToLower()) Then
					axisNode = element
					Exit For
				End If
			Next element

			If axisNode Is Nothing Then
				axisNode = doc.CreateElement("Axis")
				axisNode.SetAttribute("name", MyBase.Name)
				node.AppendChild(axisNode)
			End If

			TrendLogConfig.WriteColorToXml(axisNode, Me.Color, "color")
			axisNode.SetAttribute("lineWeight", CStr(Me.LineWeight))
		End Sub

		Public Sub LoadTo(value As AxisInfo)
			value.Color = Me.Color
			value.Thickness = Me.LineWeight
		End Sub

		Public Sub LoadFrom(value As AxisInfo, index As Integer)
			Me.Color = value.Color
			Me.LineWeight = value.Thickness
		End Sub
#End Region

	End Class

	Public MustInherit Class ObjectConfigBase
	#Region " Constructor"
		Protected Sub New()
		End Sub

		Protected Sub New(value As String)
			Me.Name = value
		End Sub
	#End Region

#Region " Member(s)"
		''' <summary>
		''' Starts as an empty string, never Nothing, unless a derived class assigns it.
		''' </summary>
		Private m_Name As String = String.Empty
#End Region

#Region " Propertie(s)"
		Public Property Name() As String
			Get
				Return Me.m_Name
			End Get

			Protected Set(value As String)
				Me.m_Name = value
			End Set
		End Property
#End Region

	End Class
End Namespace
