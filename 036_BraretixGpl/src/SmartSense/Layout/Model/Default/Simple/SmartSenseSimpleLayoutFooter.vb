' Defines the footer component of the simple layout, with occupancy and light show flags and an
' occupancy register reference, together with its XML writer. The getters fetch, by name, the
' properties registered in InitializeProperties. The writer drops the occupancy register while
' occupancy is hidden.
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Domain
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports System.ComponentModel
Namespace SmartSense.Layout.Model.Default.Simple
	''' <summary>
	''' Written as the Footer element by SmartSenseSimpleLayoutFooterXmlWriter, the writer named in
	''' the ObjectXmlWriter attribute.
	''' </summary>
	<XmlElementName("Footer"), ObjectXmlWriter(GetType(SmartSenseSimpleLayoutFooterXmlWriter))>
	Public Class SmartSenseSimpleLayoutFooter
		Inherits SmartSenseLayoutSimpleComponent

		''' <summary>
		''' ShowOccupancy.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False), XmlElementPath("Occupancy"), XmlElementName("Visible")>
		Public ReadOnly Property ShowOccupancy As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowOccupancy"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' OccupancyRegister.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementPath("Occupancy"), XmlElementName("Register")>
		Public ReadOnly Property OccupancyRegister As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				Return DirectCast(Properties("OccupancyRegister"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property
		
		''' <summary>
		''' ShowLight
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False), XmlElementPath("Lights"), XmlElementName("Visible")>
		Public ReadOnly Property ShowLight As GenericProperty(Of Boolean)
			Get
				' ShowLight sits under the Lights path but has no register property beside it, so
				' the writer never filters anything on its account.
				Return DirectCast(Properties("ShowLight"), GenericProperty(Of Boolean))
			End Get
		End Property

		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Adds the three properties under the keys the getters read, giving the register its own
		''' new reference, and calls Save once all three are in.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowOccupancy"))
			AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "OccupancyRegister", New SmartSenseLayoutRegisterReference()))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowLight"))

			Save()
		End Sub
	End Class

	Public Class SmartSenseSimpleLayoutFooterXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter

		Public Overloads Property ObjectToWrite As SmartSenseSimpleLayoutFooter
			Get
				Return MyBase.ObjectToWrite
			End Get
			Set
				MyBase.ObjectToWrite = Value
			End Set
		End Property

		Public Overrides Function CanWrite(objectType As Type) As Boolean
			Return GetType(SmartSenseSimpleLayoutFooter).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
			' Only OccupancyRegister is conditional: with ShowOccupancy False it is skipped, while
			' ShowOccupancy, ShowLight and every other property go on to the base writer. Unlike
			' the temperature writer, nothing here checks a Visible flag.
			If prop Is ObjectToWrite.OccupancyRegister AndAlso Not ObjectToWrite.ShowOccupancy.Value Then Return
			MyBase.WritePropertyToXmlNode(prop, node)
		End Sub
	End Class
End Namespace
