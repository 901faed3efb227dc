Imports Braretix.Shared.Properties

Namespace Configuration.Common.BLE
	''' <summary>
	''' Represents a BLE GATT characteristic
	''' </summary>
	Public Interface IBLECharacteristic
		Inherits IObjectPropertyContainer

		''' <summary>
		''' Gets the id of the characteristic
		''' </summary>
		ReadOnly Property Id As UInteger

		''' <summary>
		''' Gets or sets the access rights of the characteristic
		''' </summary>
		Property PropertyFlags As BLECharacteristicPropertyFlags

		''' <summary>
		''' Gets the type of the value. Should implement IBLEBinaryRepresentable
		''' </summary>
		ReadOnly Property ValueType As Type

		''' <summary>
		''' Gets or sets the characteristic's value
		''' </summary>
		Property Value As IBLEValue
	End Interface

	''' <summary>
	''' Marks an element that may contains others
	''' </summary>
	Public Interface IBLEElementContainer
		''' <summary>
		''' Gets the other elements contained in this one
		''' </summary>
		ReadOnly Property Elements As BLEElementCollection
	End Interface

	''' <summary>
	''' Marks an object that holds a data
	''' </summary>
	Public Interface IBLEValue
		''' <summary>
		''' Gets or sets the data
		''' </summary>
		Property Data As Object
	End Interface

	''' <summary>
	''' Marks an element that handles IBLEValue
	''' </summary>
	Public Interface IBLEValueElement
		''' <summary>
		''' Gets the vaule's data or a default value
		''' </summary>
		ReadOnly Property Value As Object

		''' <summary>
		''' Gets the default value
		''' </summary>
		ReadOnly Property DefaultValue As Object

		''' <summary>
		''' Gets the tag that replace the language in a template
		''' </summary>
		ReadOnly Property ValueTag As String
	End Interface
End Namespace
