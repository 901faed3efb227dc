' Defines the header component of the simple layout, holding show flags and register references
' for CO2 and EcoVue, along with its XML writer. Properties are registered under string keys in
' InitializeProperties and read back by the getters with the same keys. The writer leaves out each
' register whose show flag is off.
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Domain
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports System.ComponentModel
Namespace SmartSense.Layout.Model.Default.Simple
	''' <summary>
	''' Serialized as the Header element through SmartSenseSimpleLayoutHeaderXmlWriter.
	''' </summary>
	<XmlElementName("Header"), ObjectXmlWriter(GetType(SmartSenseSimpleLayoutHeaderXmlWriter))>
	Public Class SmartSenseSimpleLayoutHeader
		Inherits SmartSenseLayoutSimpleComponent

		''' <summary>
		''' ShowCo2.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False), XmlElementPath("CO2"), XmlElementName("Visible")>
		Public ReadOnly Property ShowCo2 As GenericProperty(Of Boolean)
			Get
				' The keys ShowCo2 and Co2Register are spelled here with a lowercase o, matching
				' this class's own AddProperty calls rather than the CO2 keys of the temperature
				' component.
				Return DirectCast(Properties("ShowCo2"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' Co2Register.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementPath("CO2"), XmlElementName("Register")>
		Public ReadOnly Property Co2Register As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				Return DirectCast(Properties("Co2Register"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property
		''' <summary>
		''' ShowEcoVue.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False), XmlElementPath("EcoVue"), XmlElementName("Visible")>
		Public ReadOnly Property ShowEcoVue As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowEcoVue"), GenericProperty(Of Boolean))
			End Get
		End Property
		
		''' <summary>
		''' EcoVueRegister.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementPath("EcoVue"), XmlElementName("Register")>
		Public ReadOnly Property EcoVueRegister As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				Return DirectCast(Properties("EcoVueRegister"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property

		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Registers the two flags and the two register references, each reference a separate new
		''' instance, and calls Save after the last one.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowCo2"))
			AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "Co2Register", New SmartSenseLayoutRegisterReference()))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowEcoVue"))
			AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "EcoVueRegister", New SmartSenseLayoutRegisterReference()))

			Save()
		End Sub
	End Class

	Public Class SmartSenseSimpleLayoutHeaderXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter

		''' <summary>
		''' Typed view of the base ObjectToWrite so the filter can compare the incoming property
		''' against this header's properties.
		''' </summary>
		Public Overloads Property ObjectToWrite As SmartSenseSimpleLayoutHeader
			Get
				Return MyBase.ObjectToWrite
			End Get
			Set
				MyBase.ObjectToWrite = Value
			End Set
		End Property

		Public Overrides Function CanWrite(objectType As Type) As Boolean
			Return GetType(SmartSenseSimpleLayoutHeader).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
			' Properties are matched by reference with Is, so the first Case that names the
			' incoming property decides. A register is dropped when its flag is False, and
			' everything else, the flags included, reaches the base writer. No Visible gate
			' applies to the header.
			Select Case True
				Case prop Is ObjectToWrite.Co2Register
					If Not ObjectToWrite.ShowCo2.Value Then Return
				Case prop Is ObjectToWrite.EcoVueRegister
					If Not ObjectToWrite.ShowEcoVue.Value Then Return
			End Select

			MyBase.WritePropertyToXmlNode(prop, node)
		End Sub

	End Class
End Namespace
