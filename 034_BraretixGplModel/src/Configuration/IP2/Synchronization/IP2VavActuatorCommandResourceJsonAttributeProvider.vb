Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
	''' <summary>
	''' Supplies JSON names and visibility for IP2VavActuatorCommandResource properties. Units and
	''' default value are named in every context. The remaining properties depend on
	''' ProviderContext.
	''' </summary>
	Public Class IP2VavActuatorCommandResourceJsonAttributeProvider
		Inherits IP2ObjectResourceJsonAttributeProvider

#Region "Constants"

		''' <summary>
		''' Compared with ProviderContext in GetPropertiesAttributes. Any other value adds only the
		''' units and default-value names.
		''' </summary>
		Public Const HardwareIOContext As String = "HardwareIO"
		Public Const BacnetContext As String = "Bacnet"

#End Region

#Region "public properties"

		Private _ProviderContext As String
		Public ReadOnly Property ProviderContext() As String
			Get
				Return _ProviderContext
			End Get
		End Property

#End Region

#Region "Ctors"

		''' <summary>
		''' See overload.
		''' </summary>
		Public Sub New()
			' An empty context matches neither constant, so only the common names are added.
			Me.New(String.Empty)
		End Sub


		''' <summary>
		''' Creates a new instance of the <see cref="IP2VavActuatorCommandResourceJsonAttributeProvider"/>.
		'''</summary>
		Public Sub New(providerContext As String)
			MyBase.New()

			_ProviderContext = providerContext
		End Sub

#End Region

#Region "Methods"

#Region "CanProvide()"

		''' <summary>
		''' Checks whether this class can provide attributes for a given type.
		''' </summary>
		''' <param name="objectType">Type to test for provider compatibility.</param>
		''' <returns><c>true</c> if the <paramref name="objectType"/> is compatible with this provider.</returns>
		Public Overrides Function CanProvide(objectType As Type) As Boolean
			Return GetType(IP2VavActuatorCommandResource).IsAssignableFrom(objectType)
		End Function

#End Region

#Region "GetPropertiesAttributes()"

		''' <summary>
		''' Gets the properties attributes to consider as a dictionary.
		''' </summary>
		''' <param name="container"></param>
		''' <param name="propertyAttributes"></param>
		Public Overrides Sub GetPropertiesAttributes(
			container As IObjectPropertyContainer,
			propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty)
		)

			' Base attributes are added first; the ones below are added on top of them.
			MyBase.GetPropertiesAttributes(container, propertyAttributes)

			Dim jsonObject As IP2VavActuatorCommandResource = TryCast(container, IP2VavActuatorCommandResource)
			' Containers of another type get only the base attributes.
			If jsonObject Is Nothing Then
				Return
			End If

			' Add property names that must be translated.
			propertyAttributes.AddAttribute(jsonObject.ObjectUnit, New JsonPropertyNameAttribute("units"))
			propertyAttributes.AddAttribute(jsonObject.DefaultValue, New JsonPropertyNameAttribute("default-value"))
			' A Nothing or unknown context takes Case Else. ObjectName, broadcast, COV and alarm
			' then get no attribute from this class.
			Select Case ProviderContext
				Case HardwareIOContext
					GetHardwareIOPropertiesAttributes(jsonObject, propertyAttributes)
					Exit Select
				Case BacnetContext
					GetBacnetPropertiesAttributes(jsonObject, propertyAttributes)
					Exit Select
				Case Else
					'
					'	No access _PROPERTY are no relevant in the context of a ip2 vaef actuator command resource
					'
					Exit Select
			End Select

		End Sub

#Region "Add/Modify Base Attributes"

		''' <summary>
		''' In hardware-io output the broadcast, COV and alarm properties are hidden, and ObjectName
		''' is written as "name".
		''' </summary>
		Private Sub GetHardwareIOPropertiesAttributes(
			resource As IP2VavActuatorCommandResource,
			propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty)
		)
			'
			'	These properties don’t appear within a hardware io object resource event if if teir place and header.
			' The only common denominator object type and hardware-io-type should be used to identify the properties relatives to the hardware io resource.
			'
			propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
			propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
			propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
			propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))
			propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))
			propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))

		End Sub


		''' <summary>
		''' Exposes the same properties the hardware-io context hides, under their BACnet names,
		''' with ObjectName as "object-name".
		''' </summary>
		Private Sub GetBacnetPropertiesAttributes(
			resource As IP2VavActuatorCommandResource,
			propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty)
		)
			'
			'	The _Properties defined by the VirtualActuatorPositionResource are supported by the ND_Bacnet.
			'  It means that we add them in the Json only if the JsonAttributeprovier context is in the case of the SerializationServiceContextBacnet context
			'

			propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("object-name"))
			propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
			propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
			' CovPeriod is written as "cov-max-send-time", not under a name derived from the
			' property.
			propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
			propertyAttributes.AddAttribute(resource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
			propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))

		End Sub

#End Region

#End Region

#End Region

	End Class
End Namespace
