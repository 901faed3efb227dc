' Defines the temperature edit component of the simple layout as a set of named, typed properties,
' along with the writer that turns it into XML. InitializeProperties registers every property
' under a string key. Each getter fetches its entry back from the base Properties collection by
' that same key, and the attributes on the getter give the XML element path and name. The writer
' is tied to the class through the ObjectXmlWriter attribute. It decides for each property passed
' to WritePropertyToXmlNode whether to write it, dropping everything except Visible while the
' component is hidden and each register whose show flag is off.
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Domain
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports System.ComponentModel
Namespace SmartSense.Layout.Model.Default.Simple

	''' <summary>
	''' Serialized under the element name Temperature. The ObjectXmlWriter attribute selects
	''' SmartSenseSimpleLayoutEditTemperatureXmlWriter, so that writer's filtering rules apply to
	''' instances of this class.
	''' </summary>
	<XmlElementName("Temperature"), ObjectXmlWriter(GetType(SmartSenseSimpleLayoutEditTemperatureXmlWriter))>
	Public Class SmartSenseSimpleLayoutEditTemperature
		Inherits SmartSenseLayoutSimpleComponent

		''' <summary>
		''' Visible.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False)>
		Public ReadOnly Property Visible As GenericProperty(Of Boolean)
			Get
				' The key string must match the name given to AddProperty in InitializeProperties.
				' DirectCast throws InvalidCastException if the registered entry is not a
				' GenericProperty(Of Boolean). The same holds for every getter below with its own
				' type.
				Return DirectCast(Properties("Visible"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' ShowHeatingCooling.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False), XmlElementPath("HeatingCooling"), XmlElementName("Visible")>
		Public ReadOnly Property ShowHeatingCooling As GenericProperty(Of Boolean)
			Get
				' Shares the XmlElementPath HeatingCooling with HeatingCoolingRegister, so the
				' flag and the register sit under one path as Visible and Register. The Humidity,
				' CO2 and SpaceTemp pairs below follow the same pattern.
				Return DirectCast(Properties("ShowHeatingCooling"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' HeatingCoolingRegister.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementPath("HeatingCooling"), XmlElementName("Register")>
		Public ReadOnly Property HeatingCoolingRegister As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				Return DirectCast(Properties("HeatingCoolingRegister"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property

		''' <summary>
		''' ShowHumidity.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False), XmlElementPath("Humidity"), XmlElementName("Visible")>
		Public ReadOnly Property ShowHumidity As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowHumidity"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' HumidityRegister.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementPath("Humidity"), XmlElementName("Register")>
		Public ReadOnly Property HumidityRegister As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				Return DirectCast(Properties("HumidityRegister"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property

		''' <summary>
		''' ShowCo2.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False), XmlElementPath("CO2"), XmlElementName("Visible")>
		Public ReadOnly Property ShowCO2 As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowCO2"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' Co2Register.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementPath("CO2"), XmlElementName("Register")>
		Public ReadOnly Property CO2Register As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				Return DirectCast(Properties("CO2Register"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property
		''' <summary>
		''' ShowSpaceTemp.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False), XmlElementPath("SpaceTemp"), XmlElementName("Visible")>
		Public ReadOnly Property ShowSpaceTemp As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("ShowSpaceTemp"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' SpaceTempRegister.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementPath("SpaceTemp"), XmlElementName("Register")>
		Public ReadOnly Property SpaceTempRegister As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				Return DirectCast(Properties("SpaceTempRegister"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property
		''' <summary>
		''' SpaceTempPrecision.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(1.0), XmlElementPath("SpaceTemp"), XmlElementName("Precision")>
		Public ReadOnly Property SpaceTempPrecision As GenericProperty(Of Single)
			Get
				' Grouped with the space temperature register under SpaceTemp. The writer checks
				' ShowSpaceTemp for this property as it does for the register.
				Return DirectCast(Properties("SpaceTempPrecision"), GenericProperty(Of Single))
			End Get
		End Property
		''' <summary>
		''' SetpointRegister.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementPath("Setpoint"), XmlElementName("Register")>
		Public ReadOnly Property SetpointRegister As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				' None of the Setpoint properties has a show flag of its own, so the writer gates
				' them only on Visible.
				Return DirectCast(Properties("SetpointRegister"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property
		''' <summary>
		''' SetpointFeedbackRegister.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), XmlElementPath("Setpoint"), XmlElementName("FeedbackRegister")>
		Public ReadOnly Property SetpointFeedbackRegister As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				Return DirectCast(Properties("SetpointFeedbackRegister"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property
		''' <summary>
		''' SetpointLimitMode.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(SmartSenseLimitMode.Absolute), XmlElementPath("Setpoint"), XmlElementName("Mode"), ValueRepresentation(ValueRepresentation.Element)>
		Public ReadOnly Property SetpointLimitMode As GenericProperty(Of SmartSenseLimitMode)
			Get
				Return DirectCast(Properties("SetpointLimitMode"), GenericProperty(Of SmartSenseLimitMode))
			End Get
		End Property
		''' <summary>
		''' SetpointHighLimit.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(1.0), XmlElementPath("Setpoint"), XmlElementName("HighLimit")>
		Public ReadOnly Property SetpointHighLimit As GenericProperty(Of Single)
			Get
				Return DirectCast(Properties("SetpointHighLimit"), GenericProperty(Of Single))
			End Get
		End Property
		''' <summary>
		''' SetpointLowLimit.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(1.0), XmlElementPath("Setpoint"), XmlElementName("LowLimit")>
		Public ReadOnly Property SetpointLowLimit As GenericProperty(Of Single)
			Get
				Return DirectCast(Properties("SetpointLowLimit"), GenericProperty(Of Single))
			End Get
		End Property
		''' <summary>
		''' SetpointIncrement.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(1.0), XmlElementPath("Setpoint"), XmlElementName("Increment")>
		Public ReadOnly Property SetpointIncrement As GenericProperty(Of Single)
			Get
				Return DirectCast(Properties("SetpointIncrement"), GenericProperty(Of Single))
			End Get
		End Property

		''' <summary>
		''' SetpointShowAuto.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Element), DefaultValue(False), XmlElementPath("Setpoint"), XmlElementName("ShowAuto")>
		Public ReadOnly Property SetpointShowAuto As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("SetpointShowAuto"), GenericProperty(Of Boolean))
			End Get
		End Property
		''' <summary>
		''' Only forwards the component manager and id to the base constructor; nothing else is set
		''' up here.
		''' </summary>
		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		''' <summary>
		''' Deserialization constructor in the SerializationInfo/StreamingContext pattern. It only
		''' forwards to the base, so any restoring of property values is left to the base class.
		''' </summary>
		Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Registers each property under the exact key its getter looks up. Each register property
		''' gets its own new SmartSenseLayoutRegisterReference, so no two share an instance, while
		''' the Boolean, Single and enum properties are created without an explicit value.
		''' MyBase.InitializeProperties runs first, so base properties are added before these.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowHeatingCooling"))
			AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "HeatingCoolingRegister", New SmartSenseLayoutRegisterReference()))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowHumidity"))
			AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "HumidityRegister", New SmartSenseLayoutRegisterReference()))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowCO2"))
			AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "CO2Register", New SmartSenseLayoutRegisterReference()))
			AddProperty(New GenericProperty(Of Boolean)(Me, "ShowSpaceTemp"))
			AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "SpaceTempRegister", New SmartSenseLayoutRegisterReference()))
			AddProperty(New GenericProperty(Of Single)(Me, "SpaceTempPrecision"))
			AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "SetpointRegister", New SmartSenseLayoutRegisterReference()))
			AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "SetpointFeedbackRegister", New SmartSenseLayoutRegisterReference()))
			AddProperty(New GenericProperty(Of SmartSenseLimitMode)(Me, "SetpointLimitMode"))
			AddProperty(New GenericProperty(Of Single)(Me, "SetpointHighLimit"))
			AddProperty(New GenericProperty(Of Single)(Me, "SetpointLowLimit"))
			AddProperty(New GenericProperty(Of Single)(Me, "SetpointIncrement"))
			AddProperty(New GenericProperty(Of Boolean)(Me, "SetpointShowAuto"))

			' Save is called only after all seventeen properties have been added.
			Save()
		End Sub
	End Class

	''' <summary>
	''' Writer bound to the temperature component. It adds visibility filtering on top of
	''' SmartSenseLayoutSimpleComponentXmlWriter and leaves the actual node writing to the base.
	''' </summary>
	Public Class SmartSenseSimpleLayoutEditTemperatureXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter

		''' <summary>
		''' Re-exposes the base ObjectToWrite typed as the temperature component so the checks below
		''' can reach its properties.
		''' </summary>
		Public Overloads Property ObjectToWrite As SmartSenseSimpleLayoutEditTemperature
			Get
				Return MyBase.ObjectToWrite
			End Get
			Set
				MyBase.ObjectToWrite = Value
			End Set
		End Property

		Public Overrides Function CanWrite(objectType As Type) As Boolean
			' IsAssignableFrom accepts the component type itself and any type derived from it, and
			' rejects every other type.
			Return GetType(SmartSenseSimpleLayoutEditTemperature).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As System.Xml.XmlNode)
			' When Visible is false, only the Visible property itself passes and every other
			' property handed here is dropped silently. For example, Visible False with
			' ShowHumidity True still writes nothing but Visible.
			If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then
				' Select Case True runs only the first Case whose expression is True. A register
				' whose show flag is off returns before the base call, while the show flags
				' themselves and any property matching no Case fall through and are written. For
				' example, with Visible True and ShowCO2 False, ShowCO2 is written but CO2Register
				' is skipped.
				Select Case True
					Case prop Is ObjectToWrite.HeatingCoolingRegister
						If Not ObjectToWrite.ShowHeatingCooling.Value Then Return
					Case prop Is ObjectToWrite.HumidityRegister
						If Not ObjectToWrite.ShowHumidity.Value Then Return
					Case prop Is ObjectToWrite.CO2Register
						If Not ObjectToWrite.ShowCO2.Value Then Return
					' Precision shares the SpaceTemp gate with the register, so both are left out
					' together when ShowSpaceTemp is false.
					Case prop Is ObjectToWrite.SpaceTempRegister OrElse prop Is ObjectToWrite.SpaceTempPrecision
						If Not ObjectToWrite.ShowSpaceTemp.Value Then Return
				End Select
				MyBase.WritePropertyToXmlNode(prop, node)
			End If
		End Sub

	End Class


	''' <summary>
	''' Declares no members, so all of its behavior comes from
	''' SmartSenseLayoutSimpleContainerXmlWriter.
	''' </summary>
	Public Class SmartSenseSimpleLayoutEditXmlWriter
		Inherits SmartSenseLayoutSimpleContainerXmlWriter

	End Class

End Namespace
