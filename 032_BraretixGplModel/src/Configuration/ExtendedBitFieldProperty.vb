' Packs an ordered list of integer fields of chosen bit widths into the fewest bytes that hold
' them, with the first field in the lowest bits. Each field is a 64-bit signed scalar property,
' and a width list runs parallel to the fields; the running total of widths sets the byte size.
' Encoding builds a binary digit string per field and cuts it into bytes, and decoding walks the
' bits back in the same order. The text form is Base64 of the big-endian bytes, and Save, Cancel
' and HasChanged fan out to the fields.
Imports System.Collections.ObjectModel
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools

Namespace Configuration

    ''' <summary>
    ''' A <see cref="ExtendedBitFieldProperty"/> defines a structure of bit field properties.
    ''' A bit field is a variable number of contiguos bits and doesn't necessarily align on
    ''' byte boundaries.
    ''' </summary>
    ''' <remarks>
    ''' This property uses an alternative implementation and defines an arbitrary collection of
    ''' <see cref="ScalarProperty"/> items.
    ''' </remarks>
    <System.Diagnostics.DebuggerDisplay("Name: {Name}, Type: {GetType().Name}, BitCount: {Bits.Count}")>
    Public Class ExtendedBitFieldProperty
        Inherits ResourceProperty

        #Region "Private members"

        Private m_Bits As New List(Of ScalarProperty)
        ''' <summary>
        ''' Same order and count as m_Bits: entry i is the width of field i. Both lists only grow,
        ''' in the constructor and in AddBitField.
        ''' </summary>
        Private m_BitSizes As New List(Of Integer)
        Private m_TotalNumberOfBits As Integer
        ''' <summary>
        ''' A read-only view over m_Bits that also serves as this property's value and as both the
        ''' old and new value in its change event.
        ''' </summary>
        Private m_ReadOnlyBits As New ReadOnlyCollection(Of ScalarProperty)(m_Bits)

        #End Region

        #Region "Public properties"

        Public Overrides ReadOnly Property BinarySize() As Integer
            Get
                ' For example, widths 3, 5 and 4 total 12 bits, which round up to 2 bytes.
                Return CInt(Math.Ceiling(Me.m_TotalNumberOfBits / 8))
            End Get
        End Property

        Public ReadOnly Property Bits() As ReadOnlyCollection(Of ScalarProperty)
            Get
                Return Me.m_ReadOnlyBits
            End Get
        End Property

        Public Overrides ReadOnly Property ValueType() As Type
            Get
                Return Me.m_ReadOnlyBits.GetType()
            End Get
        End Property

        Public Overrides ReadOnly Property Properties() As Braretix.Shared.Properties.ObjectPropertyCollection(Of Braretix.Shared.Properties.ObjectProperty)
            Get
                ' A new collection is built on each read, so edits to it do not reach the fields.
                Dim objPropCollection = New Braretix.Shared.Properties.ObjectPropertyCollection(Of Braretix.Shared.Properties.ObjectProperty)
                For Each bit In Bits
                    objPropCollection.Add(bit)
                Next
                Return objPropCollection
            End Get
        End Property

        #End Region

        #Region "Constructor"

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal ParamArray bitSizes() As Integer)
            MyBase.New(owner, name)

            Me.m_BitSizes.AddRange(bitSizes)

            For i As Integer = 0 To bitSizes.Length - 1
                ' Every field made here takes the name "Value"; AddBitField gives a field its own
                ' name.
                Dim bit As New ScalarProperty(Me, "Value", ScalarPropertyType.SignedInteger64Bits)
                Me.m_Bits.Add(bit)
                Me.m_TotalNumberOfBits += bitSizes(i)
            Next
        End Sub

        #End Region

        #Region "Public methods"

        Public Sub AddBitField(ByVal name As String, ByVal bitSize As Integer)
            Dim bit As New ScalarProperty(Me, name, ScalarPropertyType.SignedInteger64Bits)
            Me.m_Bits.Add(bit)
            Me.m_BitSizes.Add(bitSize)
            Me.m_TotalNumberOfBits += bitSize
        End Sub

        Public Function GetField(ByVal name As String) As ScalarProperty
            For Each bit In Me.Bits
                ' Case-insensitive; the first match in field order wins, and Nothing comes back
                ' when none matches.
                If String.Equals(name, bit.Name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return bit
                End If
            Next

            Return Nothing
        End Function

        Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
            Dim bitStream As String = String.Empty

            For i As Integer = 0 To Me.m_Bits.Count - 1
                ' Each value is masked to its width and written in binary. With widths 3, 5, 4 and
                ' values 5, 17, 9, the digits are 101, 10001 and 1001.
                Dim bitValueString As String = Convert.ToString(CLng(Me.m_Bits(i).Value) And ((1L << Me.m_BitSizes(i)) - 1L), 2)
                If bitValueString.Length > Me.m_BitSizes(i) Then
                    bitValueString = bitValueString.Substring(bitValueString.Length - 1)
                Else
                    bitValueString = bitValueString.PadLeft(Me.m_BitSizes(i), "0"c)
                End If
                ' Later fields are prepended, so the first field ends up at the right, low-order
                ' end; in the example the stream becomes 100110001101.
                bitStream = bitValueString & bitStream
            Next

            Dim data(0 To CInt(Math.Ceiling(bitStream.Length / 8) - 1)) As Byte
            bitStream = bitStream.PadLeft(data.Length * 8, "0"c)

            For i As Integer = 0 To data.Length - 1
                ' Bytes are cut from the right, so byte 0 holds the lowest 8 bits. After padding
                ' to 16 digits, the example gives 10001101 (141) and then 00001001 (9), so {141,
                ' 9}, which is reversed to {9, 141} for big endian.
                data(i) = Convert.ToByte(bitStream.Substring(bitStream.Length - 8), 2)
                bitStream = bitStream.Remove(bitStream.Length - 8)
            Next

            If endianness = Endianness.BigEndian Then
                Array.Reverse(data)
            End If

            Return data
        End Function

        Public Overrides Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Endianness, ByVal saveAfter As Boolean)
            If endianness = Endianness.BigEndian Then
                Array.Reverse(data)
            End If

            Dim bitStream As String = String.Empty
            For Each b As Byte In data
                ' Each byte's digits are reversed so the stream reads from bit 0 upward; {141, 9}
                ' becomes 10110001 10010000. The data must hold at least BinarySize bytes, or the
                ' Substring below throws.
                Dim bitstring As Char() = Convert.ToString(b, 2).PadLeft(8, "0"c).ToCharArray()
                Array.Reverse(bitstring)
                bitStream &= New String(bitstring)
            Next

            For i As Integer = 0 To Me.m_Bits.Count - 1
                Dim bitValueString As String = bitStream.Substring(0, Me.m_BitSizes(i))
                bitStream = bitStream.Remove(0, Me.m_BitSizes(i))

                Dim chars As Char() = bitValueString.ToCharArray()
                ' The slice is in low-to-high order, so it is reversed back before parsing: 101
                ' gives 5, then 10001 gives 17 and 1001 gives 9.
                Array.Reverse(chars)
                Dim value As Long = CLng(Convert.ToUInt64(New String(chars), 2))
                ' Values go in through FastSetValue and become the saved baseline only when
                ' saveAfter is true.
                Me.m_Bits(i).FastSetValue(value)
            Next

            If saveAfter Then
                Me.Save()
            End If
        End Sub

        Public Overrides Function GetSerializedValue() As String
            Return Convert.ToBase64String(Me.GetBinaryData(Endianness.BigEndian))
        End Function

        Public Overrides Sub SetSerializedValue(ByVal value As String)
            Dim data As Byte() = Convert.FromBase64String(value)
            Me.SetBinaryData(data, Endianness.BigEndian, True)
        End Sub

        Public Overrides Sub Cancel()
            ' Checked before the fields are reverted, because afterwards none of them would report
            ' a change; a single event then covers the whole group.
            Dim wasChanged As Boolean = Me.HasChanged()
            For Each bit In Me.Bits
                bit.Cancel()
            Next
            If wasChanged Then
                Dim ev As New PropertyValueChangedEventArgs(Me, Me.m_ReadOnlyBits, Me.m_ReadOnlyBits)
                Me.OnValueChanged(ev)
            End If
        End Sub

        Public Overrides Sub Save(ByVal force As Boolean)
            For Each bit In Me.Bits
                bit.Save()
            Next
        End Sub

        Public Overrides Function HasChanged() As Boolean
            For Each bit In Me.Bits
                If bit.HasChanged() Then
                    Return True
                End If
            Next

            Return False
        End Function

        #End Region

        #Region "Protected methods"

        Protected Overrides Function GetValue() As Object
            Return Me.m_ReadOnlyBits
        End Function

        Protected Overrides Sub SetValue(ByVal value As Object)
        End Sub

        Public Overrides Sub FastSetValue(ByVal value As Object)
        End Sub

        Public Function GetBitMask(ByVal bit As ScalarProperty) As UInt32
            ' With widths 3, 5, 4, field 1 gets 11111 in front of 000, giving 11111000, which is
            ' 248. A field that is not in the list gives 0.
            Dim bitIndex As Integer = Me.Bits.IndexOf(bit)
            If bitIndex = -1 Then
                Return 0
            Else
                Dim mask As String = String.Empty
                For i As Integer = 0 To bitIndex - 1
                    mask &= New String("0"c, Me.m_BitSizes(i))
                Next
                mask = New String("1"c, Me.m_BitSizes(bitIndex)) & mask
                Return Convert.ToUInt32(mask, 2)
            End If
        End Function

        Public Overrides Function GetPropertyMemoryOffset(ByVal prop As ResourceProperty) As Integer
            Dim propIndex As Integer = Me.Bits.IndexOf(CType(prop, ScalarProperty))
            If propIndex = -1 Then
                Return -1
            Else
                Dim sizeInBits As Integer
                For i As Integer = 0 To propIndex - 1
                    sizeInBits += Me.m_BitSizes(i)
                Next

                ' The byte that holds the field's first bit. In the example, field 1 starts at bit
                ' 3, which is byte 0, and field 2 starts at bit 8, which is byte 1.
                Dim offset As Integer = CInt(Math.Floor(sizeInBits / 8))

                If TypeOf Me.Owner Is IResourcePropertyContainer Then
                    ' Adds this property's own offset within a container owner, so the result is
                    ' measured from the container rather than from this field group.
                    offset += CType(Me.Owner, IResourcePropertyContainer).GetPropertyMemoryOffset(Me)
                End If

                Return offset
            End If
        End Function

        #End Region

    End Class

End Namespace
