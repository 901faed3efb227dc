' Defines the menu component of the simple layout, an image reference plus five Boolean show
' flags, together with XML writers for the menu and for two rolling components. The menu writer
' adds nothing, so menu properties are written just as the base writer writes them. The rolling
' heating/cooling and HVAC writers apply one rule each: Visible is always passed on, and any other
' property only while Visible is true.
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Domain
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports System.ComponentModel
Namespace SmartSense.Layout.Model.Default.Simple
	''' <summary>
	''' Written as the Menu element; the ObjectXmlWriter attribute points at
	''' SmartSenseSimpleLayoutMenuXmlWriter.
	''' </summary>
	<XmlElementName("Menu"), ObjectXmlWriter(GetType(SmartSenseSimpleLayoutMenuXmlWriter))>
	Public Class SmartSenseSimpleLayoutMenu
		Inherits SmartSenseLayoutSimpleComponent

		''' <summary>
		''' Image.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element)>
		Public ReadOnly Property Image As GenericProperty(Of SmartSenseLayoutImageReference)
			Get
				' Image carries no DefaultValue attribute, unlike the flags below, which default
				' to False.
				Return DirectCast(Properties("Image"), GenericProperty(Of SmartSenseLayoutImageReference))
			End Get
		End Property
		''' <summary>
		''' ShowPcaInfo.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False)>
		Public ReadOnly Property ShowPcaInfo As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowPcaInfo"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' ShowSettings.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False)>
		Public ReadOnly Property ShowSettings As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowSettings"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' ShowTechnicianMenu.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False)>
		Public ReadOnly Property ShowTechnicianMenu As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowTechnicianMenu"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' ShowSchedule.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False)>
		Public ReadOnly Property ShowSchedule As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowSchedule"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' ShowWeather.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False)>
		Public ReadOnly Property ShowWeather As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowWeather"), GenericProperty(Of Boolean))
			End Get
		End Property

		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Registers the image reference with its own new SmartSenseLayoutImageReference and the
		''' five flags without explicit values, then calls Save once all six are present.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			AddProperty(New GenericProperty(Of SmartSenseLayoutImageReference)(Me, "Image", New SmartSenseLayoutImageReference()))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowPcaInfo"))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowSettings"))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowTechnicianMenu"))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowSchedule"))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowWeather"))

			Save()
		End Sub

	End Class

	''' <summary>
	''' Overrides nothing, so CanWrite, ObjectToWrite and property writing all come unchanged from
	''' SmartSenseLayoutSimpleComponentXmlWriter, and this class filters out no menu property.
	''' </summary>
	Public Class SmartSenseSimpleLayoutMenuXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter
	End Class

	''' <summary>
	''' Writer for the rolling heating/cooling component; its CanWrite accepts that type or any
	''' subclass.
	''' </summary>
	Public Class SmartSenseSimpleLayoutRollingHeatingCoolingXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter

		Public Overloads Property ObjectToWrite As SmartSenseSimpleLayoutRollingHeatingCooling
			Get
				Return MyBase.ObjectToWrite
			End Get
			Set
				MyBase.ObjectToWrite = Value
			End Set
		End Property

		Public Overrides Function CanWrite(objectType As Type) As Boolean
			Return GetType(SmartSenseSimpleLayoutRollingHeatingCooling).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
			' Same gate as the temperature writer: with Visible False, only Visible itself is
			' written. With Visible True every property passes, since there are no per-register
			' flags to check.
			If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then MyBase.WritePropertyToXmlNode(prop, node)
		End Sub

	End Class
	
	''' <summary>
	''' Writer for the rolling HVAC component; its CanWrite accepts that type or any subclass.
	''' </summary>
	Public Class SmartSenseSimpleLayoutRollingHvacXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter

		Public Overloads Property ObjectToWrite As SmartSenseSimpleLayoutRollingHvac
			Get
				Return MyBase.ObjectToWrite
			End Get
			Set
				MyBase.ObjectToWrite = Value
			End Set
		End Property

		Public Overrides Function CanWrite(objectType As Type) As Boolean
			Return GetType(SmartSenseSimpleLayoutRollingHvac).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
			' Visible always goes through, and any other property only when Visible is True;
			' nothing else is filtered.
			If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then MyBase.WritePropertyToXmlNode(prop, node)
		End Sub

	End Class
End Namespace
