Imports Braretix.Shared.Tools
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Configuration.Common.BLE
	''' <summary>
	''' Represents an element that can be represented in binary form for a BLE GATT configuration
	''' </summary>
	Public Interface IBLEBinaryRepresentable
		''' <summary>
		''' Gets the size of the binary representation
		''' </summary>
		''' <returns>The size</returns>
		Function GetBinarySize() As Integer

		''' <summary>
		''' Gets the binary representation
		''' </summary>
		''' <param name="endianness">The expected endianness of the data</param>
		''' <returns>The data</returns>
		''' <remarks>
		''' The returned data length should be the size of the binary representation
		''' </remarks>
		Function GetBinaryData(endianness As Endianness) As Byte()

		''' <summary>
		''' Writes the binary representation in a stream
		''' </summary>
		''' <param name="stream">The stream to write the data to</param>
		''' <param name="endianness">The expected endianness of the data</param>
		''' <returns>The number of bytes written in the stream</returns>
		Function WriteToBinaryStream(stream As Stream, endianness As Endianness) As Integer
	End Interface

	''' <summary>
	''' Represents a collection of elements that can be represented in binary form for a BLE GATT configuration
	''' </summary>
	Public Interface IBLEBinaryRepresentableCollection
		Inherits IBLEBinaryRepresentable

		''' <summary>
		''' Gets or sets the way to represent the size of this element within its parents' binary representation
		''' </summary>
		Property ElementsBinarySizeRepresentation As BLEBinaryCollectionSizeRepresentation

		''' <summary>
		''' Gets the sub-elements binary representation (without its parent's information)
		''' </summary>
		''' <param name="endianness">The expected endianness of the data</param>
		''' <returns>The data</returns>
		''' <remarks>
		''' The returned data length should be equal to the GetBinarySize() minus the size needed to represent the language.
		''' </remarks>
		Function GetElementsBinaryData(endianness As Endianness) As Byte()
	End Interface

	''' <summary>
	''' Defines the way to a specific size of element within the parents' binary representation
	''' </summary>
	Public Enum BLEBinaryCollectionSizeRepresentation
		''' <summary>
		''' No size is written before the sub-elements
		''' </summary>
		None = 0

		''' <summary>
		''' The size is represented binary span that can represent it
		''' </summary>
		Small = 1

		''' <summary>
		''' The size is represented as a simples int.
		''' </summary>
		Large = 2
	End Enum
End Namespace
