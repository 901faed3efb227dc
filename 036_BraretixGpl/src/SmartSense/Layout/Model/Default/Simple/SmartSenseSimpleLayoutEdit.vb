Imports Braretix.Gpl.UI
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Gpl.SmartSense.Layout.Model
Namespace SmartSense.Layout.Model.Default.Simple
	''' <summary>
	''' Represents a SmartSense simple layout edit.
	''' </summary>
	<XmlElementName("Edit")>
	<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutEditXmlWriter))>
	Public Class SmartSenseSimpleLayoutEdit
		Inherits SmartSenseLayoutSimpleContainer

#Region "Properties"

		''' <summary>
		''' Gets the Temperature layout.
		''' </summary>
		''' <value>The Temperature layout.</value>
		Public ReadOnly Property Temperature As SmartSenseSimpleLayoutEditTemperature
			Get
				' FirstOrDefault returns Nothing when no child of this type is present. If there
				' are several, the one added first wins. InitializeComponents adds one child of
				' each section type.
				Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutEditTemperature)().FirstOrDefault()
			End Get
		End Property

		''' <summary>
		''' Gets the Fan layout.
		''' </summary>
		''' <value>The Fan layout.</value>
		Public ReadOnly Property Fan As SmartSenseSimpleLayoutEditFan
			Get
				' Returns Nothing when there is no fan child. Callers must allow for that before
				' reading Visible or Register.
				Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutEditFan)().FirstOrDefault()
			End Get
		End Property

		''' <summary>
		''' Gets the Hvac layout.
		''' </summary>
		''' <value>The Hvac layout.</value>
		Public ReadOnly Property Hvac As SmartSenseSimpleLayoutEditHvac
			Get
				' Returns Nothing when there is no HVAC child. The lookup is by type, not by
				' position in ChildNodes.
				Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutEditHvac)().FirstOrDefault()
			End Get
		End Property

		''' <summary>
		''' Gets the Lights layout.
		''' </summary>
		''' <value>The Lights layout.</value>
		Public ReadOnly Property Lights As SmartSenseSimpleLayoutEditLights
			Get
				' Returns Nothing when there is no lights child. The lookup is by type, not by
				' position.
				Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutEditLights)().FirstOrDefault()
			End Get
		End Property


		''' <summary>
		''' Gets the Sunblinds layout.
		''' </summary>
		''' <value>The Sunblinds layout.</value>
		Public ReadOnly Property Sunblinds As SmartSenseSimpleLayoutEditSunblinds
			Get
				' Returns Nothing when there is no sunblinds child. The lookup is by type, not by
				' position.
				Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutEditSunblinds)().FirstOrDefault()
			End Get
		End Property
		''' <summary>
		''' Gets the Scenes layout.
		''' </summary>
		''' <value>The Scenes layout.</value>
		Public ReadOnly Property Scenes As SmartSenseSimpleLayoutEditScenes
			Get
				' Returns Nothing when there is no scenes child. The lookup is by type, not by
				' position.
				Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutEditScenes)().FirstOrDefault()
			End Get
		End Property

		''' <summary>
		''' Gets the Custom Actions layout.
		''' </summary>
		''' <value>The CustomActions layout.</value>
		Public ReadOnly Property CustomActions As SmartSenseSimpleLayoutEditCustomActions
			Get
				' Returns Nothing when there is no custom actions child. The lookup is by type,
				' not by position.
				Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutEditCustomActions)().FirstOrDefault()
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Smart Sense Layout Edit.
		''' </summary>
		''' <param name="componentManager">The layout component manager.</param>
		''' <param name="id">The layout Id. </param>
		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="SmartSenseSimpleLayoutEdit"/> class for deserialization.
		''' </summary>
		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub InitializeComponents()
			MyBase.InitializeComponents()
			Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutEditTemperature)())
			Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutEditFan)())
			Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutEditHvac)())
			Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutEditLights)())
			Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutEditSunblinds)())
			Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutEditScenes)())
			Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutEditCustomActions)())
		End Sub

#End Region

	End Class

#Region "XmlWriter"
	''' <summary>
	''' This writer adds no override, so nothing is filtered by visibility. The custom actions
	''' component has only Visible, so there is nothing else to drop.
	''' </summary>
	Public Class SmartSenseSimpleLayoutEditCustomActionsXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter
	End Class
	''' <summary>
	'''  XmlWriter of the <see cref="SmartSenseSimpleLayoutEditFan"/>
	''' </summary>
	Public Class SmartSenseSimpleLayoutEditFanXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter

#Region "Properties"

		''' <summary>
		''' Gets or sets the object to write.
		''' </summary>
		''' <value>The object to write.</value>
		Public Shadows Property ObjectToWrite As SmartSenseSimpleLayoutEditFan
			Get
				' TryCast gives Nothing when the base holds an object of another type. Because the
				' property is Shadows, code that reaches the writer through a base-typed reference
				' gets the base property instead of this one.
				Return TryCast(MyBase.ObjectToWrite, SmartSenseSimpleLayoutEditFan)
			End Get
			Set(value As SmartSenseSimpleLayoutEditFan)
				MyBase.ObjectToWrite = value
			End Set
		End Property

#End Region

#Region "Methods"


		''' <summary>
		''' Check if the given type can be writen by this writer.
		''' </summary>
		''' <param name="objectType">The type to check.</param>
		''' <returns></returns>
		Public Overrides Function CanWrite(objectType As Type) As Boolean
			' IsAssignableFrom also accepts subclasses of the fan, so they are written with the
			' same visibility filter.
			Return GetType(SmartSenseSimpleLayoutEditFan).IsAssignableFrom(objectType)
		End Function

		''' <summary>
		''' Write the given node as {the component}.
		''' </summary>
		''' <param name="prop">The Property.</param>
		''' <param name="node">The node to write the property.</param>
		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As Xml.XmlNode)
			' The Visible property itself always passes this check, so a hidden fan still writes
			' Visible="False". Every other property is written only while Visible.Value is True.
			' The Is test compares references, so it holds only while the getter returns the same
			' instance that is stored under "Visible".
			If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then
				MyBase.WritePropertyToXmlNode(prop, node)
			End If
		End Sub

#End Region

	End Class

	''' <summary>
	''' Represents a SmartSense simple layout edit Fan.
	''' </summary>
	<XmlElementName("Fan")>
	<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutEditFanXmlWriter))>
	Public Class SmartSenseSimpleLayoutEditFan
		Inherits SmartSenseLayoutSimpleComponent

#Region "Properties"

		''' <summary>
		''' Is the fan is visible.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(False)>
		Public ReadOnly Property Visible As GenericProperty(Of Boolean)
			Get
				' Returns Nothing if the "Visible" entry holds a property of another type. The
				' writer's visibility check then throws.
				Return TryCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
			End Get
		End Property

		''' <summary>
		''' The mode of the fan.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(Braretix.Gpl.Model.Configuration.IP.SmartSense.SmartSenseFanSpeedMode.Level)>
		<ValueRepresentation(ValueRepresentation.String)>
		Public ReadOnly Property Mode As GenericProperty(Of Gpl.Model.Configuration.IP.SmartSense.SmartSenseFanSpeedMode)
			Get
				' With ValueRepresentation.String the enum is written as text. Renaming a
				' SmartSenseFanSpeedMode member therefore changes the written XML.
				Return TryCast(Me.Properties("Mode"), GenericProperty(Of Gpl.Model.Configuration.IP.SmartSense.SmartSenseFanSpeedMode))
			End Get
		End Property

		''' <summary>
		''' The the register of the fan.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		Public ReadOnly Property Register As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				' This is the register the fan writes to. FeedbackRegister is kept under its own
				' key and written as its own attribute.
				Return TryCast(Me.Properties("Register"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property

		''' <summary>
		''' The feedback register of the fan.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		Public ReadOnly Property FeedbackRegister As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				' This is written only while the fan is visible, like every fan property except
				' Visible.
				Return TryCast(Me.Properties("FeedbackRegister"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property

		''' <summary>
		''' Show auto in the layout.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(True)>
		Public ReadOnly Property ShowAuto As GenericProperty(Of Boolean)
			Get
				' ShowAuto is declared with DefaultValue True on the fan but False on lights and
				' sunblinds, so each section keeps its own default.
				Return TryCast(Me.Properties("ShowAuto"), GenericProperty(Of Boolean))
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Smart Sense Layout Edit Fan.
		''' </summary>
		''' <param name="componentManager">The layout component manager.</param>
		''' <param name="id">The layout Id. </param>
		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="SmartSenseSimpleLayoutEditFan"/> class for deserialization.
		''' </summary>
		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Each key passed here must match the key the matching getter reads from Properties. If a
		''' name is misspelled, that getter returns Nothing.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			' Only the two register properties are given an initial object. The DefaultValue
			' attributes on the getters are separate from these constructor arguments.
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
			MyBase.AddProperty(New GenericProperty(Of Gpl.Model.Configuration.IP.SmartSense.SmartSenseFanSpeedMode)(Me, "Mode"))
			' Register and FeedbackRegister each get their own new reference object, so changing
			' one never changes the other.
			MyBase.AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "Register", New SmartSenseLayoutRegisterReference()))
			MyBase.AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "FeedbackRegister", New SmartSenseLayoutRegisterReference()))
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "ShowAuto"))
			' Save is called last, so it runs after every property above has been added.
			MyBase.Save()
		End Sub

#End Region
	End Class

	''' <summary>
	'''  XmlWriter of the <see cref="SmartSenseSimpleLayoutEditHvac"/>
	''' </summary>
	Public Class SmartSenseSimpleLayoutEditHvacXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter

#Region "Properties"

		''' <summary>
		''' Gets or sets the object to write.
		''' </summary>
		''' <value>The object to write.</value>
		Public Shadows Property ObjectToWrite As SmartSenseSimpleLayoutEditHvac
			Get
				' TryCast gives Nothing when the base holds another type. The visibility check in
				' WritePropertyToXmlNode dereferences the result without a Nothing test.
				Return TryCast(MyBase.ObjectToWrite, SmartSenseSimpleLayoutEditHvac)
			End Get
			Set(value As SmartSenseSimpleLayoutEditHvac)
				MyBase.ObjectToWrite = value
			End Set
		End Property

#End Region

#Region "Methods"


		''' <summary>
		''' Check if the given type can be writen by this writer.
		''' </summary>
		''' <param name="objectType">The type to check.</param>
		''' <returns></returns>
		Public Overrides Function CanWrite(objectType As Type) As Boolean
			' Subclasses of the HVAC component are also accepted and get the same filter.
			Return GetType(SmartSenseSimpleLayoutEditHvac).IsAssignableFrom(objectType)
		End Function

		''' <summary>
		''' Write the given node as {the component}.
		''' </summary>
		''' <param name="prop">The Property.</param>
		''' <param name="node">The node to write the property.</param>
		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As Xml.XmlNode)
			' The HVAC section uses the same rule as the fan: Visible is always written. Register
			' and HideEco are written only while the section is visible. If the object being
			' written is not an HVAC component, ObjectToWrite is Nothing and this line throws
			' NullReferenceException.
			If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then
				MyBase.WritePropertyToXmlNode(prop, node)
			End If
		End Sub

#End Region

	End Class

	''' <summary>
	''' Represents a SmartSense simple layout edit Hvac.
	''' </summary>
	<XmlElementName("HVAC")>
	<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutEditHvacXmlWriter))>
	Public Class SmartSenseSimpleLayoutEditHvac
		Inherits SmartSenseLayoutSimpleComponent

#Region "Properties"

		''' <summary>
		''' Is the Hvac visible.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(False)>
		Public ReadOnly Property Visible As GenericProperty(Of Boolean)
			Get
				Return TryCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
			End Get
		End Property

		''' <summary>
		''' The the register of the Hvac.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		Public ReadOnly Property Register As GenericProperty(Of SmartSenseLayoutRegisterReference)
			Get
				' This is written only while the HVAC section is visible.
				Return TryCast(Me.Properties("Register"), GenericProperty(Of SmartSenseLayoutRegisterReference))
			End Get
		End Property
		''' <summary>
		''' HideEco is a plain Boolean with default False. It is written only while the HVAC section
		''' is visible.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(False)>
		Public ReadOnly Property HideEco As GenericProperty(Of Boolean)
			Get
				Return TryCast(Me.Properties("HideEco"), GenericProperty(Of Boolean))
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Smart Sense Layout Edit Hvac.
		''' </summary>
		''' <param name="componentManager">The layout component manager.</param>
		''' <param name="id">The layout Id. </param>
		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="SmartSenseSimpleLayoutEditHvac"/> class for deserialization.
		''' </summary>
		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' The keys "Visible", "Register" and "HideEco" must stay identical to those read by the
		''' getters above.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
			' The HVAC register starts as a new, separate reference object for each component.
			MyBase.AddProperty(New GenericProperty(Of SmartSenseLayoutRegisterReference)(Me, "Register", New SmartSenseLayoutRegisterReference()))
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "HideEco"))
			MyBase.Save()
		End Sub

#End Region
	End Class

	''' <summary>
	''' Represents a SmartSense simple layout edit lights.
	''' </summary>
	<XmlElementName("Lights")>
	<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutEditLightsXmlWriter))>
	Public Class SmartSenseSimpleLayoutEditLights
		Inherits SmartSenseLayoutSimpleComponent

#Region "Properties"

		''' <summary>
		''' Show lights.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(False)>
		Public ReadOnly Property Visible As GenericProperty(Of Boolean)
			Get
				' Other lights properties depend on this value when the XML is written.
				Return TryCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
			End Get
		End Property

		''' <summary>
		''' Show auto in the layout.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(False)>
		Public ReadOnly Property ShowAuto As GenericProperty(Of Boolean)
			Get
				Return TryCast(Me.Properties("ShowAuto"), GenericProperty(Of Boolean))
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Smart Sense Layout Edit Lights.
		''' </summary>
		''' <param name="componentManager">The layout component manager.</param>
		''' <param name="id">The layout Id. </param>
		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="SmartSenseSimpleLayoutEditLights"/> class for deserialization.
		''' </summary>
		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Lights has only Visible and ShowAuto. They are read back under these exact keys.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "ShowAuto"))
			MyBase.Save()
		End Sub

#End Region
	End Class

	''' <summary>
	''' Represents a SmartSense simple layout edit custom actions.
	''' </summary>
	<XmlElementName("CustomActions")>
	<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutEditCustomActionsXmlWriter))>
	Public Class SmartSenseSimpleLayoutEditCustomActions
		Inherits SmartSenseLayoutSimpleComponent

#Region "Properties"

		''' <summary>
		''' Show customactions.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(False)>
		Public ReadOnly Property Visible As GenericProperty(Of Boolean)
			Get
				Return TryCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
			End Get
		End Property
#End Region

#Region "Constructors"

		''' <summary>
		''' Smart Sense Layout Edit customactions.
		''' </summary>
		''' <param name="componentManager">The layout component manager.</param>
		''' <param name="id">The layout Id. </param>
		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="SmartSenseSimpleLayoutEditCustomActions"/> class for deserialization.
		''' </summary>
		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Custom actions has only Visible. This is why its writer needs no filter.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
			MyBase.Save()
		End Sub

#End Region
	End Class

	''' <summary>
	'''  XmlWriter of the <see cref="SmartSenseSimpleLayoutEditLights"/>
	''' </summary>
	Public Class SmartSenseSimpleLayoutEditLightsXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter

#Region "Properties"

		''' <summary>
		''' Gets or sets the object to write.
		''' </summary>
		''' <value>The object to write.</value>
		Public Shadows Property ObjectToWrite As SmartSenseSimpleLayoutEditLights
			Get
				' TryCast gives Nothing when the base holds another type. The filter below would
				' then throw.
				Return TryCast(MyBase.ObjectToWrite, SmartSenseSimpleLayoutEditLights)
			End Get
			Set(value As SmartSenseSimpleLayoutEditLights)
				MyBase.ObjectToWrite = value
			End Set
		End Property

#End Region

#Region "Methods"


		''' <summary>
		''' Check if the given type can be writen by this writer.
		''' </summary>
		''' <param name="objectType">The type to check.</param>
		''' <returns></returns>
		Public Overrides Function CanWrite(objectType As Type) As Boolean
			' Subclasses of the lights component are also accepted.
			Return GetType(SmartSenseSimpleLayoutEditLights).IsAssignableFrom(objectType)
		End Function

		''' <summary>
		''' Write the given node as {the component}.
		''' </summary>
		''' <param name="prop">The Property.</param>
		''' <param name="node">The node to write the property.</param>
		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As Xml.XmlNode)
			' Lights uses the same rule: ShowAuto is left out of the XML whenever Visible.Value is
			' False, so a hidden section never carries ShowAuto.
			If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then
				MyBase.WritePropertyToXmlNode(prop, node)
			End If
		End Sub

#End Region

	End Class

	''' <summary>
	'''  XmlWriter of the <see cref="SmartSenseSimpleLayoutEditScenes"/>
	''' </summary>
	Public Class SmartSenseSimpleLayoutEditScenesXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter
	End Class

#End Region

	''' <summary>
	''' Represents a SmartSense simple layout edit Scenes.
	''' </summary>
	<XmlElementName("Scenes")>
	<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutEditScenesXmlWriter))>
	Public Class SmartSenseSimpleLayoutEditScenes
		Inherits SmartSenseLayoutSimpleComponent

#Region "Properties"

		''' <summary>
		''' Show Scenes.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(False)>
		Public ReadOnly Property Visible As GenericProperty(Of Boolean)
			Get
				Return TryCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Smart Sense Layout Edit Scenes.
		''' </summary>
		''' <param name="componentManager">The layout component manager.</param>
		''' <param name="id">The layout Id. </param>
		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="SmartSenseSimpleLayoutEditScenes"/> class for deserialization.
		''' </summary>
		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' Scenes has only Visible, so its writer, which adds no override, writes the same
		''' attributes as a filtering one would.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
			MyBase.Save()
		End Sub

#End Region
	End Class

	''' <summary>
	''' Represents a SmartSense simple layout edit sunblinds.
	''' </summary>
	<XmlElementName("Sunblinds")>
	<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutEditSunblindsXmlWriter))>
	Public Class SmartSenseSimpleLayoutEditSunblinds
		Inherits SmartSenseLayoutSimpleComponent

#Region "Properties"

		''' <summary>
		''' Show sunblinds.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(False)>
		Public ReadOnly Property Visible As GenericProperty(Of Boolean)
			Get
				' ShowAuto depends on this value when the XML is written.
				Return TryCast(Me.Properties("Visible"), GenericProperty(Of Boolean))
			End Get
		End Property

		''' <summary>
		''' Show auto in the layout.
		''' </summary>
		<XmlRepresentation(XmlRepresentation.Attribute)>
		<System.ComponentModel.DefaultValue(False)>
		Public ReadOnly Property ShowAuto As GenericProperty(Of Boolean)
			Get
				Return TryCast(Me.Properties("ShowAuto"), GenericProperty(Of Boolean))
			End Get
		End Property

#End Region

#Region "Constructors"

		''' <summary>
		''' Smart Sense Layout Edit Sunblinds.
		''' </summary>
		''' <param name="componentManager">The layout component manager.</param>
		''' <param name="id">The layout Id. </param>
		Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
			MyBase.New(componentManager, id)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="SmartSenseSimpleLayoutEditSunblinds"/> class for deserialization.
		''' </summary>
		Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>
		''' The keys must match the Sunblinds getters. ShowAuto here is a separate property from the
		''' fan's and the lights' ShowAuto.
		''' </summary>
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "Visible"))
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "ShowAuto"))
			MyBase.Save()
		End Sub

#End Region
	End Class

	''' <summary>
	'''  XmlWriter of the <see cref="SmartSenseSimpleLayoutEditSunblinds"/>
	''' </summary>
	Public Class SmartSenseSimpleLayoutEditSunblindsXmlWriter
		Inherits SmartSenseLayoutSimpleComponentXmlWriter

#Region "Properties"

		''' <summary>
		''' Gets or sets the object to write.
		''' </summary>
		''' <value>The object to write.</value>
		Public Shadows Property ObjectToWrite As SmartSenseSimpleLayoutEditSunblinds
			Get
				' TryCast gives Nothing when the base holds another type. The filter below would
				' then throw.
				Return TryCast(MyBase.ObjectToWrite, SmartSenseSimpleLayoutEditSunblinds)
			End Get
			Set(value As SmartSenseSimpleLayoutEditSunblinds)
				MyBase.ObjectToWrite = value
			End Set
		End Property

#End Region

#Region "Methods"


		''' <summary>
		''' Check if the given type can be writen by this writer.
		''' </summary>
		''' <param name="objectType">The type to check.</param>
		''' <returns></returns>
		Public Overrides Function CanWrite(objectType As Type) As Boolean
			' Subclasses of the sunblinds component are also accepted.
			Return GetType(SmartSenseSimpleLayoutEditSunblinds).IsAssignableFrom(objectType)
		End Function

		''' <summary>
		''' Write the given node as {the component}.
		''' </summary>
		''' <param name="prop">The Property.</param>
		''' <param name="node">The node to write the property.</param>
		Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As Xml.XmlNode)
			' Sunblinds uses the same rule: ShowAuto is written only while Visible.Value is True.
			' Visible is always written.
			If prop Is ObjectToWrite.Visible OrElse ObjectToWrite.Visible.Value Then
				MyBase.WritePropertyToXmlNode(prop, node)
			End If
		End Sub

#End Region

	End Class
End Namespace
