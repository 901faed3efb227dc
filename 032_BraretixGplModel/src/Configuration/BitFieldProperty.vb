' Packs a fixed number of boolean sub-properties into a byte-sized field and converts the field to
' and from raw bytes and Base64 text. Bit i goes to byte i \ 8 at position i Mod 8. The bits are
' created once in the constructor and are exposed only through a read-only wrapper over the same
' list. Change tracking, saving and cancelling are passed on to the individual bits, and the field
' raises a single ValueChanged event when a cancel undoes any of them. Big-endian order reverses
' the whole byte array, not the bits within each byte.
Imports System.Collections.ObjectModel
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools

Namespace Configuration
''' <summary>
''' Represents a set of bits stored in a field.
''' </summary>
<DebuggerDisplay("Name: {Name}, Type: {GetType().Name}, BitCount: {Bits.Count}")>
Public Class BitFieldProperty
	Inherits ResourceProperty
#Region "Private constants"
	''' <summary>
	''' Filled only by the constructor; the wrapper below views this same list, so it never needs
	''' rebuilding.
	''' </summary>
	Private m_Bits As List(Of BooleanProperty) = New List(Of BooleanProperty)()
	Private m_ReadOnlyBits As New ReadOnlyCollection(Of BooleanProperty)(m_Bits)
#End Region

#Region "Properties"
	Public Overrides ReadOnly Property BinarySize As Integer
		Get
			' Rounds up to whole bytes, e.g. 10 bits give Ceiling(1.25) = 2 bytes and zero bits
			' give 0.
			Return CInt(Math.Ceiling(m_Bits.Count / 8))
		End Get
	End Property
	''' <summary>
	''' Gets the list of bits that this property owns.
	''' </summary>
	Public ReadOnly Property Bits() As ReadOnlyCollection(Of BooleanProperty)
		Get
			Return m_ReadOnlyBits
		End Get
	End Property
	Public Overrides ReadOnly Property ValueType() As Type
		Get
			Return m_ReadOnlyBits.GetType()
		End Get
	End Property
	Public ReadOnly Property Value() As ReadOnlyCollection(Of BooleanProperty)
		Get
			Return CType(GetValue(), ReadOnlyCollection(Of BooleanProperty))
		End Get
	End Property
	Public Overrides ReadOnly Property Properties() As ObjectPropertyCollection(Of ObjectProperty)
		Get
			' A new collection is built on every read, so adding to it does not change the field.
			Dim result As ObjectPropertyCollection(Of ObjectProperty) = New ObjectPropertyCollection(Of ObjectProperty)()
			For Each bit As BooleanProperty In Bits
				result.Add(bit)
			Next
			Return result
		End Get
	End Property
#End Region

#Region "Constructors"
	Public Sub New(owner As Object, name As String, numberOfBits As Integer)
		MyBase.New(owner, name)
		For index As Integer = 0 To numberOfBits - 1
			' Every bit gets the same name "Value", which GetPropertyName turns into an indexed
			' name; a count of zero or less creates no bits.
			m_Bits.Add(New BooleanProperty(Me, "Value"))
		Next
	End Sub
#End Region

#Region "Public methods"
	Public Overrides Function GetBinaryData(endianness As Endianness) As Byte()
		Dim data As Byte() = New Byte(BinarySize - 1) {}
		For index As Integer = 0 To m_Bits.Count - 1
			' Example: with bits 0 and 9 set in a 10-bit field, byte 0 becomes 0x01 and byte 1
			' becomes 0x02.
			data(index \ 8) = CByte(data(index \ 8) Or ((System.Convert.ToByte(m_Bits(index).Value)) And 1) << (index Mod 8))
		Next
		If endianness = Endianness.BigEndian Then
			' Reverses byte order only, so the example above becomes {0x02, 0x01}.
			Array.Reverse(data)
		End If
		Return data
	End Function
	Public Overrides Sub SetBinaryData(data As Byte(), endianness As Endianness, saveAfter As Boolean)
		If endianness = Endianness.BigEndian Then
			' The caller's array is reversed in place before reading, and it must hold at least
			' BinarySize bytes or the index goes out of range.
			Array.Reverse(data)
		End If
		For index As Integer = 0 To m_Bits.Count - 1
			m_Bits(index).FastSetValue(CType((data(index \ 8) >> (index Mod 8)) And 1, Byte))
		Next
		If saveAfter Then
			Save()
		End If
	End Sub
	''' <Summary>
	''' Get a byte array containing the serialized property value.
	''' </Summary>
	Public Overrides Function GetSerializedValue() As String
		' Big-endian on both sides, so SetSerializedValue reads back what this writes and then
		' saves.
		Return System.Convert.ToBase64String(GetBinaryData(Endianness.BigEndian))
	End Function
	''' <Summary>
	''' Set the property value from a serialized string.
	''' </Summary>
	Public Overrides Sub SetSerializedValue(value As String)
		Dim data As Byte() = System.Convert.FromBase64String(value)
		SetBinaryData(data, Endianness.BigEndian, True)
	End Sub
	Public Overrides Sub Cancel()
		' Read before the bits are cancelled, since afterwards HasChanged would report False.
		Dim changed As Boolean = HasChanged()
		For Each bit As BooleanProperty In Bits
			bit.Cancel()
		Next
		If changed = True Then
			' Old and new values are the same read-only collection, so listeners learn only that
			' something changed.
			Dim e As PropertyValueChangedEventArgs = New PropertyValueChangedEventArgs(Me, m_ReadOnlyBits, m_ReadOnlyBits)
			OnValueChanged(e)
		End If
	End Sub
	Public Overrides Sub Save(force As Boolean)
		For Each prop As BooleanProperty In Bits
			prop.Save()
		Next
	End Sub
	Public Overrides Function HasChanged() As Boolean
		For Each prop As BooleanProperty In Bits
			' Returns at the first changed bit; a field with no bits reports False.
			If prop.HasChanged() Then
				Return True
			End If
		Next
		Return False
	End Function
	Protected Overrides Function GetValue() As Object
		Return m_ReadOnlyBits
	End Function
	Protected Overrides Sub SetValue(value As Object)
	End Sub
	Public Overrides Sub FastSetValue(value As Object)
	End Sub
	''' <summary>
	''' Resets (set to false) all the boolean properties.
	''' </summary>
	Public Sub Reset()
		For Each p As BooleanProperty In m_Bits
			p.Value = False
		Next
	End Sub
	''' <summary>
	''' Returns an unsigned long value with the proper bits set (value=1, 2, 4, 8, 16, 32, 64, 128, ...).
	''' </summary>
	Public Function GetBitMask() As ULong
		Dim ret As ULong = CType(0, ULong)
		For i As Integer = 0 To Bits.Count - 1
			If Bits(i).Value = True Then
				' Bit i contributes 2^i, e.g. bits 0 and 2 set give 1 Or 4 = 5.
				ret = ret Or CULng(1) << i
			End If
		Next
		Return ret
	End Function
	''' <summary>
	''' Returns an unsigned long value with the proper bit set (value=1, 2, 4, 8, 16, 32, 64, 128, ...).
	''' </summary>
	Public Function GetBitMask(bit As BooleanProperty) As UInteger
		Dim idx As Integer = Bits.IndexOf(bit)
		' A bit not owned by this field, or one beyond the 32 bits of the mask, gives an empty mask.
		If idx = -1 OrElse idx > 31 Then
			Return CType(0, UInteger)
		End If
		' Example: index 3 gives 8.
		Return CUInt(1) << idx
	End Function
	Public Overrides Function GetPropertyName(prop As ObjectProperty) As String
		If prop.Name = "Value" Then
			' Example: the third bit of a field named Flags reads "Flags[2]".
			Return String.Format("{0}[{1}]", Me.Name, Bits.IndexOf(TryCast(prop, BooleanProperty)))
		End If
		Return prop.Name
	End Function
	Public Overrides Function GetPropertyMemoryOffset(prop As ResourceProperty) As Integer
		' TryCast yields Nothing for anything that is not a BooleanProperty, and the list holds no
		' Nothing entries, so such input returns -1.
		Dim index As Integer = Bits.IndexOf(TryCast(prop, BooleanProperty))
		If index = -1 Then
			Return -1
		End If
		' Byte within the field, e.g. bit 11 is in byte 1; the owner's offset for this field is
		' then added, so with an owner offset of 4 the result is 5.
		Dim offset As Integer = CInt(Math.Floor(index / 8))
		If TypeOf Owner Is IResourcePropertyContainer Then
			offset += DirectCast(Owner, IResourcePropertyContainer).GetPropertyMemoryOffset(Me)
		End If
		Return offset
	End Function
#End Region

End Class
End Namespace
