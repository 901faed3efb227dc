Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

	''' <summary>
	''' The context string "HardwareIO" equals
	''' IP2VavActuatorCommandResourceJsonAttributeProvider.HardwareIOContext. If either changes, the
	''' hardware-io names and hidden properties no longer line up with this writer.
	''' </summary>
	<ObjectAttributeProvider(GetType(IP2VavActuatorCommandResourceJsonAttributeProvider), "HardwareIO")>
	Public Class IP2VavActuatorCommandResourceHardwareIOJsonWriter
		Inherits IP2ObjectResourceBacnetJsonWriter

#Region "Public properties"

#Region "ObjectToWrite"

		''' <summary>
		''' Gets or sets the object whose properties will be written as JSON.
		''' </summary>
		''' <value>The object to write.</value>
		Shadows Property ObjectToWrite() As IP2VavActuatorCommandResource
			Get
				' DirectCast throws InvalidCastException if the base holds another type. CanWrite
				' admits only IP2VavActuatorCommandResource and its subclasses.
				Return DirectCast(MyBase.ObjectToWrite, IP2VavActuatorCommandResource)
			End Get
			Set
				MyBase.ObjectToWrite = Value
			End Set
		End Property

#End Region

#End Region

#Region "Public methods"

#Region "CanWrite()"

		''' <summary>
		''' Determines whether this class can write the json content associated with a type.
		''' </summary>
		''' <param name="objectType">The type to test for writing JSON compatibility.</param>
		''' <returns><c>true</c> if this type can be serialized as JSON; otherwise <c>false</c>.</returns>
		Public Overrides Function CanWrite(objectType As System.Type) As Boolean
			Return GetType(IP2VavActuatorCommandResource).IsAssignableFrom(objectType)
		End Function

#End Region

#End Region

#Region "Protected methods"

#Region "WriteVirtualPropertiesToJObject()"

		''' <summary>
		''' Writes the specific virtual properties values as JSON.
		''' </summary>
		''' <param name="rootNode">The node where the properties values will be written.</param>
		Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)

			' Base virtual properties are written first, then the hardware-io ones.
			MyBase.WriteVirtualPropertiesToJObject(rootNode)

			WriteModuleNumberToJObject(rootNode)
			WriteOutputConfigToJObject(rootNode)

		End Sub

#End Region

#Region "WriteKeyToJObject"
		Protected Overrides Sub WriteKeyToJObject(ByVal rootNode As Newtonsoft.Json.Linq.JContainer)
			' The key is the hardware id, not the BACnet object identifier that is left out below.
			JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.GetHardwareId())
		End Sub
#End Region

#Region "WriteObjectIdentifierToJObject()"

		Protected Overrides Sub WriteObjectIdentifierToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
			'expected empty because the object reference are not presentend for hardware io access.
		End Sub

#End Region

#Region "WriteModuleNumberToJObject()"

		Private Sub WriteModuleNumberToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
			' The module number is written as a JSON string, not as a number.
			JsonTools.WriteElementValueFromPath(rootNode, "module", ObjectToWrite.GetModuleNumber().ToString())
		End Sub

#End Region

#Region "WriteOutputConfigToJObject()"

		''' <summary>
		''' Writes the output config try virtua properties values as JSON.
		''' </summary>
		''' <param name="rootNode">The node where the properties values will be written.</param>
		Private Sub WriteOutputConfigToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
			' Every value in this block is a constant, identical for every resource. None of them
			' is read from ObjectToWrite.
			JsonTools.WriteElementValueFromPath(rootNode, "hand-off-auto-value", Single.NaN)
			JsonTools.WriteElementValueFromPath(rootNode, "reverse-action", False)
			JsonTools.WriteElementValueFromPath(rootNode, "warm-up-time", 0.0)
			JsonTools.WriteElementValueFromPath(rootNode, "cool-down-time", 0.0)
			JsonTools.WriteElementValueFromPath(rootNode, "signal-type", "Analog0To10Volts")
			JsonTools.WriteElementValueFromPath(rootNode, "period", 10.0)
			JsonTools.WriteElementValueFromPath(rootNode, "hand-off-auto", "Undefined")
			' Maximum 10.0 and minimum 0.0 match the Analog0To10Volts signal type written above;
			' change them together.
			JsonTools.WriteElementValueFromPath(rootNode, "maximum", 10.0)
			JsonTools.WriteElementValueFromPath(rootNode, "minimum", 0.0)
		End Sub

#End Region

#End Region

	End Class
End Namespace
