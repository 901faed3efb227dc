Namespace Tools
    ''' <summary>
    ''' Provides a set of routines used for conversion from a native data type to a byte array (F# compatible)
    ''' or vice versa.
    ''' </summary>
    Public NotInheritable Class BinaryConverter

#Region " Constructor "

        ''' <summary>
        ''' All members are shared; the private constructor keeps the class from being instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

#End Region

#Region " GetBytes methods "

        ''' <summary>
        ''' Convert an 16-bit signed integer to a byte array using a prescribed
        ''' byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>
        ''' A byte array of length <b>2</b> containing the result of
        ''' the conversion, in little-endian byte order.
        ''' </returns>
        <CLSCompliant(False)>
        Public Shared Function GetBytes(ByVal value As Short) As Byte()
            ' The Short widens to Long, so the Long overload of ConvertLongToBytes is chosen and
            ' only the low 2 bytes of the sign-extended value are kept. Example: -2 gives {&HFE,
            ' &HFF}.
            Return ConvertLongToBytes(value, 2, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Convert an 32-bit signed integer to a byte array using a prescribed
        ''' byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>
        ''' A byte array of length <b>4</b> containing the result of
        ''' the conversion, in little-endian byte order.
        ''' </returns>
        <CLSCompliant(False)>
        Public Shared Function GetBytes(ByVal value As Int32) As Byte()
            ' Only the low 4 bytes of the sign-extended Long are kept. Example: 1 gives {1, 0, 0,
            ' 0}.
            Return ConvertLongToBytes(value, 4, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Convert an 64-bit signed integer to a byte array using a prescribed
        ''' byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>
        ''' A byte array of length <b>8</b> containing the result of
        ''' the conversion, in little-endian byte order.
        ''' </returns>
        Public Shared Function GetBytes(ByVal value As Int64) As Byte()
            Return ConvertLongToBytes(value, 8, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Convert an single-precision (32-bit) floating-point value to
        ''' a byte array using a prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>
        ''' A byte array of length <b>4</b> containing the result of
        ''' the conversion, in little-endian byte order.
        ''' </returns>
        Public Shared Function GetBytes(ByVal value As Single) As Byte()
            ' Widening a Single to Double is exact, and ConvertDoubleToBytes narrows it back for
            ' size 4, so the 4 bytes describe the original Single unchanged.
            Return ConvertDoubleToBytes(value, 4, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Convert an double-precision (64-bit) floating-point value to
        ''' a byte array using a prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <returns>
        ''' A byte array of length <b>8</b> containing the result of
        ''' the conversion, in little-endian byte order.
        ''' </returns>
        Public Shared Function GetBytes(ByVal value As Double) As Byte()
            Return ConvertDoubleToBytes(value, 8, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Convert an 16-bit signed integer to a byte array using a prescribed
        ''' byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="endianness">The byte order for the result</param>
        ''' <returns>
        ''' A byte array of length <b>2</b> containing the result of
        ''' the conversion.
        ''' </returns>
        <CLSCompliant(False)>
        Public Shared Function GetBytes(ByVal value As Short, ByVal endianness As Endianness) As Byte()
            ' Every private routine tests only for BigEndian, so any other Endianness value is
            ' written as little-endian.
            Return ConvertLongToBytes(value, 2, endianness)
        End Function

        ''' <summary>
        ''' Convert an 32-bit signed integer to a byte array using a prescribed
        ''' byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="endianness">The byte order for the result</param>
        ''' <returns>
        ''' A byte array of length <b>4</b> containing the result of
        ''' the conversion.
        ''' </returns>
        <CLSCompliant(False)>
        Public Shared Function GetBytes(ByVal value As Int32, ByVal endianness As Endianness) As Byte()
            Return ConvertLongToBytes(value, 4, endianness)
        End Function

        ''' <summary>
        ''' Convert an 64-bit signed integer to a byte array using a prescribed
        ''' byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="endianness">The byte order for the result</param>
        ''' <returns>
        ''' A byte array of length <b>8</b> containing the result of
        ''' the conversion.
        ''' </returns>
        Public Shared Function GetBytes(ByVal value As Int64, ByVal endianness As Endianness) As Byte()
            Return ConvertLongToBytes(value, 8, endianness)
        End Function

        ''' <summary>
        ''' Convert an single-precision (32-bit) floating-point value to
        ''' a byte array using a prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="endianness">The byte order for the result</param>
        ''' <returns>
        ''' A byte array of length <b>4</b> containing the result of
        ''' the conversion.
        ''' </returns>
        Public Shared Function GetBytes(ByVal value As Single, ByVal endianness As Endianness) As Byte()
            Return ConvertDoubleToBytes(value, 4, endianness)
        End Function

        ''' <summary>
        ''' Convert an double-precision (64-bit) floating-point value to
        ''' a byte array using a prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="endianness">The byte order for the result</param>
        ''' <returns>
        ''' A byte array of length <b>8</b> containing the result of
        ''' the conversion.
        ''' </returns>
        Public Shared Function GetBytes(ByVal value As Double, ByVal endianness As Endianness) As Byte()
            Return ConvertDoubleToBytes(value, 8, endianness)
        End Function

        ''' <summary>
        ''' Get an array of <paramref name="numberOfBytes"/> bytes representing the
        ''' given <b>Int64</b> value using a prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="numberOfBytes">The number of bytes in the result array.</param>
        ''' <param name="endianness">The byte order for the result</param>
        ''' <returns>
        ''' A byte array of length <paramref name="numberOfBytes"/> containing the result
        ''' of the conversion.
        ''' </returns>
        Public Shared Function GetBytes(ByVal value As Int64, ByVal numberOfBytes As Int32, ByVal endianness As Endianness) As Byte()
            ' A numberOfBytes below 8 drops the high bytes. Above 8, the arithmetic shift fills
            ' the extra bytes with &HFF for a negative value and 0 otherwise. Example: -1 with 3
            ' bytes gives {&HFF, &HFF, &HFF}. Zero gives an empty array.
            Return ConvertLongToBytes(value, numberOfBytes, endianness)
        End Function

        ''' <summary>
        ''' Get an array of <paramref name="numberOfBytes"/> bytes representing the
        ''' given <b>UInt64</b> value using a prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="numberOfBytes">The number of bytes in the result array.</param>
        ''' <param name="endianness">The byte order for the result</param>
        ''' <returns>
        ''' A byte array of length <paramref name="numberOfBytes"/> containing the result
        ''' of the conversion.
        ''' </returns>
        <CLSCompliant(False)>
        Public Shared Function GetBytes(ByVal value As UInt64, ByVal numberOfBytes As Int32, ByVal endianness As Endianness) As Byte()
            ' The ULong overload shifts logically, so bytes beyond the eighth are always 0.
            Return ConvertLongToBytes(value, numberOfBytes, endianness)
        End Function

#End Region

#Region " PutBytes methods "

        ''' <summary>
        ''' Put the byte representation of a given <b>Int16</b> value into
        ''' an existing byte array at a prescribed initial index, using a
        ''' prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to put</param>
        ''' <param name="bytes">The byte array to write to</param>
        ''' <param name="startIndex">The initial index to begin writing at</param>
        ''' <param name="endianness">The byte order to place the data</param>
        <CLSCompliant(False)>
        Public Shared Sub PutBytes(ByVal value As Short, ByRef bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness)
            ' Bytes are stored one at a time. If the target is too short, the bytes that fit are
            ' already written when IndexOutOfRangeException is thrown. The ByRef array itself is
            ' never reassigned.
            Dim data() As Byte = ConvertLongToBytes(value, 2, endianness)

            For ix = 0 To data.Length - 1
                bytes(startIndex + ix) = data(ix)
            Next
        End Sub

        ''' <summary>
        ''' Put the byte representation of a given <b>Int32</b> value into
        ''' an existing byte array at a prescribed initial index, using a
        ''' prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to put</param>
        ''' <param name="bytes">The byte array to write to</param>
        ''' <param name="startIndex">The initial index to begin writing at</param>
        ''' <param name="endianness">The byte order to place the data</param>
        <CLSCompliant(False)>
        Public Shared Sub PutBytes(ByVal value As Int32, ByRef bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness)
            ' Needs startIndex + 3 to lie inside bytes. Writes stop partway if it does not.
            Dim data() As Byte = ConvertLongToBytes(value, 4, endianness)

            For ix = 0 To data.Length - 1
                bytes(startIndex + ix) = data(ix)
            Next
        End Sub

        ''' <summary>
        ''' Put the byte representation of a given <b>Int64</b> value into
        ''' an existing byte array at a prescribed initial index, using a
        ''' prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to put</param>
        ''' <param name="bytes">The byte array to write to</param>
        ''' <param name="startIndex">The initial index to begin writing at</param>
        ''' <param name="endianness">The byte order to place the data</param>
        Public Shared Sub PutBytes(ByVal value As Int64, ByRef bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness)
            ' Needs startIndex + 7 to lie inside bytes. Writes stop partway if it does not.
            Dim data() As Byte = ConvertLongToBytes(value, 8, endianness)

            For ix = 0 To data.Length - 1
                bytes(startIndex + ix) = data(ix)
            Next
        End Sub

        ''' <summary>
        ''' Put the byte representation of a given <b>Single-precision (32-bit)</b> value into
        ''' an existing byte array at a prescribed initial index, using a
        ''' prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to put</param>
        ''' <param name="bytes">The byte array to write to</param>
        ''' <param name="startIndex">The initial index to begin writing at</param>
        ''' <param name="endianness">The byte order to place the data</param>
        Public Shared Sub PutBytes(ByVal value As Single, ByRef bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness)
            ' Needs startIndex + 3 to lie inside bytes. Writes stop partway if it does not.
            Dim data() As Byte = ConvertDoubleToBytes(value, 4, endianness)

            For ix = 0 To data.Length - 1
                bytes(startIndex + ix) = data(ix)
            Next
        End Sub

        ''' <summary>
        ''' Put the byte representation of a given <b>double-precision (64-bit)</b> value into
        ''' an existing byte array at a prescribed initial index, using a
        ''' prescribed byte order.
        ''' </summary>
        ''' <param name="value">The value to put</param>
        ''' <param name="bytes">The byte array to write to</param>
        ''' <param name="startIndex">The initial index to begin writing at</param>
        ''' <param name="endianness">The byte order to place the data</param>
        Public Shared Sub PutBytes(ByVal value As Double, ByRef bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness)
            ' Needs startIndex + 7 to lie inside bytes. Writes stop partway if it does not.
            Dim data() As Byte = ConvertDoubleToBytes(value, 8, endianness)

            For ix = 0 To data.Length - 1
                bytes(startIndex + ix) = data(ix)
            Next
        End Sub

#End Region

#Region " ToXXX methods "

        ''' <summary>
        ''' Converts the specified array of little-endian bytes to an 16-bit
        ''' signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <returns>A 16-bit signed integer</returns>
        Public Shared Function ToInt16(ByVal bytes As Byte()) As Int16
            ' A signed 2-byte read gives -32768 to 32767, so the implicit narrowing of the Long to
            ' Int16 cannot overflow. Bytes past index 1 are ignored.
            Return ConvertBytesToLong(bytes, 0, 2, True, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Converts the specified array of little-endian bytes to an 16-bit
        ''' unsigned integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <returns>A 16-bit unsigned integer</returns>
        <CLSCompliant(False)>
        Public Shared Function ToUInt16(ByVal bytes As Byte()) As UInt16
            ' An unsigned 2-byte read gives 0 to 65535, which always fits UInt16.
            Return ConvertBytesToLong(bytes, 0, 2, False, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Converts the specified array of little-endian bytes to an 32-bit
        ''' signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <returns>A 32-bit signed integer</returns>
        Public Shared Function ToInt32(ByVal bytes As Byte()) As Int32
            ' A signed 4-byte read always fits Int32. Bytes past index 3 are ignored.
            Return ConvertBytesToLong(bytes, 0, 4, True, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Converts the specified array of little-endian bytes to an 32-bit
        ''' unsigned integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <returns>A 32-bit unsigned integer</returns>
        <CLSCompliant(False)>
        Public Shared Function ToUInt32(ByVal bytes As Byte()) As UInt32
            ' An unsigned 4-byte read gives 0 to 4294967295, which always fits UInt32.
            Return ConvertBytesToLong(bytes, 0, 4, False, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Converts the specified array of little-endian bytes to an 64-bit signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <returns>A 64-bit signed integer</returns>
        Public Shared Function ToInt64(ByVal bytes As Byte()) As Int64
            Return ConvertBytesToLong(bytes, 0, 8, True, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Converts the specified array of bytes, in a given endianness, to an 16-bit
        ''' signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 16-bit signed integer</returns>
        Public Shared Function ToInt16(ByVal bytes As Byte(), ByVal endianness As Endianness) As Int16
            Return ConvertBytesToLong(bytes, 0, 2, True, endianness)
        End Function

        ''' <summary>
        ''' Converts the specified array of bytes, in a given endianness, to an 16-bit
        ''' unsigned integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 16-bit unsigned integer</returns>
        <CLSCompliant(False)>
        Public Shared Function ToUInt16(ByVal bytes As Byte(), ByVal endianness As Endianness) As UInt16
            Return ConvertBytesToLong(bytes, 0, 2, False, endianness)
        End Function

        ''' <summary>
        ''' Converts the specified array of bytes, in a given endianness, to an 32-bit
        ''' signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 32-bit signed integer</returns>
        Public Shared Function ToInt32(ByVal bytes As Byte(), ByVal endianness As Endianness) As Int32
            Return ConvertBytesToLong(bytes, 0, 4, True, endianness)
        End Function

        ''' <summary>
        ''' Converts the specified array of bytes, in a given endianness, to an 32-bit
        ''' unsigned integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 32-bit unsigned integer</returns>
        <CLSCompliant(False)>
        Public Shared Function ToUInt32(ByVal bytes As Byte(), ByVal endianness As Endianness) As UInt32
            Return ConvertBytesToLong(bytes, 0, 4, False, endianness)
        End Function

        ''' <summary>
        ''' Converts the specified array of bytes, in a given endianness, to an 64-bit
        ''' signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 64-bit signed integer</returns>
        Public Shared Function ToInt64(ByVal bytes As Byte(), ByVal endianness As Endianness) As Int64
            Return ConvertBytesToLong(bytes, 0, 8, True, endianness)
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array starting at a specified
        ''' index to an 16-bit signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The offset of the first byte to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 16-bit signed integer, within the range of
        ''' <paramref name="startIndex"/> to and including
        ''' <paramref name="startIndex"/> + 1</returns>
        Public Shared Function ToInt16(ByVal bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness) As Int16
            Return ConvertBytesToLong(bytes, startIndex, 2, True, endianness)
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array starting at a specified
        ''' index to an 16-bit unsigned integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The offset of the first byte to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 16-bit unsigned integer, within the range of
        ''' <paramref name="startIndex"/> to and including
        ''' <paramref name="startIndex"/> + 1</returns>
        <CLSCompliant(False)>
        Public Shared Function ToUInt16(ByVal bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness) As UInt16
            Return ConvertBytesToLong(bytes, startIndex, 2, False, endianness)
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array starting at a specified
        ''' index to an 32-bit signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The offset of the first byte to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 32-bit signed integer, within the range of
        ''' <paramref name="startIndex"/> to and including
        ''' <paramref name="startIndex"/> + 3</returns>
        Public Shared Function ToInt32(ByVal bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness) As Int32
            Dim value As Long

            ' The Long is narrowed to Int32 on return. A signed 4-byte read always fits.
            value = ConvertBytesToLong(bytes, startIndex, 4, True, endianness)

            Return value
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array starting at a specified
        ''' index to an 32-bit unsigned integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The offset of the first byte to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 32-bit unsigned integer, within the range of
        ''' <paramref name="startIndex"/> to and including
        ''' <paramref name="startIndex"/> + 3</returns>
        <CLSCompliant(False)>
        Public Shared Function ToUInt32(ByVal bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness) As UInt32
            Dim value As Long

            ' The unsigned 4-byte result is non-negative and below 2^32, so the narrowing to
            ' UInt32 always succeeds.
            value = ConvertBytesToLong(bytes, startIndex, 4, False, endianness)

            Return value
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array starting at a specified
        ''' index to an 64-bit signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The offset of the first byte to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 64-bit signed integer, within the range of
        ''' <paramref name="startIndex"/> to and including
        ''' <paramref name="startIndex"/> + 7</returns>
        Public Shared Function ToInt64(ByVal bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness) As Int64
            Dim value As Long

            value = ConvertBytesToLong(bytes, startIndex, 8, True, endianness)

            Return value
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array starting at a specified
        ''' index to an 64-bit unsigned integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The offset of the first byte to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 64-bit integer, within the range of
        ''' <paramref name="startIndex"/> to and including
        ''' <paramref name="startIndex"/> + 7</returns>
        <CLSCompliant(False)>
        Public Shared Function ToUInt64(ByVal bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness) As Int64
            Dim value As Long

            value = ConvertBytesToLong(bytes, startIndex, 8, False, endianness)

            Return value
        End Function

        ''' <summary>
        ''' Convert <paramref name="numberOfBytes"/> bytes from a given byte array
        ''' starting at a particular offset from a given byte array to a 64-bit signed integer.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The offset of the first byte to convert.</param>
        ''' <param name="numberOfBytes">The number of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 64-bit signed integer</returns>
        Public Shared Function ToInt64(bytes As Byte(), startIndex As Integer, numberOfBytes As Integer, endianness As Endianness) As Int64
            Dim value As Long

            ' For 1 to 7 bytes, the sign comes from the top bit of the most significant byte.
            ' Example: 3 bytes {&HFF, &HFF, &HFF} give -1, and {&HFF, &HFF, &H7F} little-endian
            ' give 8388607.
            value = ConvertBytesToLong(bytes, startIndex, numberOfBytes, True, endianness)

            Return value
        End Function

        ''' <summary>
        ''' Convert <paramref name="numberOfBytes"/> bytes from a given byte array
        ''' starting at a particular offset from a given byte array to a 64-bit integer
        ''' read as unsigned.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The offset of the first byte to convert.</param>
        ''' <param name="numberOfBytes">The number of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>A 64-bit integer</returns>
        <CLSCompliant(False)>
        Public Shared Function ToUInt64(bytes As Byte(), startIndex As Integer, numberOfBytes As Integer, endianness As Endianness) As Int64
            Dim value As Long

            value = ConvertBytesToLong(bytes, startIndex, numberOfBytes, False, endianness)

            Return value
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array into a single-precision (32-bit) value.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <returns>The converted value</returns>
        <CLSCompliant(False)>
        Public Shared Function ToSingle(ByVal bytes As Byte()) As Single
            ' BitConverter reads in host byte order and only big-endian input is reversed, so
            ' little-endian data is read as-is on a little-endian host.
            Return ConvertBytesToDouble(bytes, 0, 4, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Convert a byte array into a single-precision (32-bit) value.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>The converted value</returns>
        <CLSCompliant(False)>
        Public Shared Function ToSingle(ByVal bytes As Byte(), ByVal endianness As Endianness) As Single
            Return ConvertBytesToDouble(bytes, 0, 4, endianness)
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array into a single-precision (32-bit) value.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The starting index in the array for conversion</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>The converted value</returns>
        <CLSCompliant(False)>
        Public Shared Function ToSingle(ByVal bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness) As Single
            Return ConvertBytesToDouble(bytes, startIndex, 4, endianness)
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array into a double-precision (64-bit) value.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <returns>The converted value</returns>
        <CLSCompliant(False)>
        Public Shared Function ToDouble(ByVal bytes As Byte()) As Double
            Return ConvertBytesToDouble(bytes, 0, 8, Endianness.LittleEndian)
        End Function

        ''' <summary>
        ''' Convert a byte array into a double-precision (64-bit) value.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>The converted value</returns>
        <CLSCompliant(False)>
        Public Shared Function ToDouble(ByVal bytes As Byte(), ByVal endianness As Endianness) As Double
            Return ConvertBytesToDouble(bytes, 0, 8, endianness)
        End Function

        ''' <summary>
        ''' Convert a little-endian byte array into a double-precision (64-bit) value.
        ''' </summary>
        ''' <param name="bytes">The array of bytes to convert</param>
        ''' <param name="startIndex">The starting index in the array for conversion</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>The converted value</returns>
        <CLSCompliant(False)>
        Public Shared Function ToDouble(ByVal bytes As Byte(), ByVal startIndex As Integer, ByVal endianness As Endianness) As Double
            Return ConvertBytesToDouble(bytes, startIndex, 8, endianness)
        End Function

        ''' <summary>
        ''' Converts the specified array of little-endian bytes to an hex string
        ''' </summary>
        ''' <param name="bytes">The array to convert</param>
        ''' <returns>The string representation of the byte array</returns>
        Public Shadows Shared Function ToString(ByVal bytes As Byte()) As String
            ' Defaults are base 16, little-endian (printed most significant byte first), upper
            ' case, and the first byte padded.
            Return ToString(bytes, 16, Endianness.LittleEndian, True, True)
        End Function

        ''' <summary>
        ''' Converts the specified array of little-endian bytes to a string
        ''' with a given base (usually 2/8/10/16 for bin/oct/dec/hex).
        ''' </summary>
        ''' <param name="bytes">The array to convert</param>
        ''' <param name="base">The base to use for string representation.</param>
        ''' <returns>The string representation of the byte array</returns>
        Public Shadows Shared Function ToString(ByVal bytes As Byte(), ByVal base As Int32) As String
            Return ToString(bytes, base, Endianness.LittleEndian, True, True)
        End Function

        ''' <summary>
        ''' Converts the specified array of bytes to an hex string using a given endianness
        ''' </summary>
        ''' <param name="bytes">The array to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>The string representation of the byte array</returns>
        Public Shadows Shared Function ToString(ByVal bytes As Byte(), ByVal endianness As Endianness) As String
            Return ToString(bytes, 16, endianness, True, True)
        End Function

        ''' <summary>
        ''' Converts the specified array of bytes to a string
        ''' with a given base (usually 2/8/10/16 for bin/oct/dec/hex).
        ''' </summary>
        ''' <param name="bytes">The array to convert</param>
        ''' <param name="base">The base to use for string representation.</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>The string representation of the byte array</returns>
        Public Shadows Shared Function ToString(ByVal bytes As Byte(), ByVal base As Int32, ByVal endianness As Endianness) As String
            Return ToString(bytes, base, endianness, True, True)
        End Function

        ''' <summary>
        ''' Converts the specified array of bytes to a string with a given endianness
        ''' with a given base (usually 2/8/10/16 for bin/oct/dec/hex). Optionally, the function
        ''' could convert all a-f digits to upper case (instead of lower case)
        ''' and pad the result left with '0'.
        ''' </summary>
        ''' <param name="bytes">The array to convert</param>
        ''' <param name="base">The base to use for string representation.</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <param name="uppercase">If true, converts hex value to upper case</param>
        ''' <param name="padLeft">If true, pads the result left with '0' (more significant bit) to output string a multiple of 2 hex digits.</param>
        ''' <returns>The string representation of the byte array</returns>
        Public Shadows Shared Function ToString(ByVal bytes As Byte(), ByVal base As Int32, ByVal endianness As Endianness, ByVal uppercase As Boolean, ByVal padLeft As Boolean) As String
            Dim resultingString As String = String.Empty
            Dim data((bytes.Length - 1)) As Byte
            Dim stringValue As String

            ' Works on a copy, so the reversal below never alters the caller's array. An empty
            ' array gives an empty string.
            System.Array.Copy(bytes, data, bytes.Length)

            ' Only LittleEndian is reversed here, so any other value prints bytes in array order.
            ' Reversing puts the most significant byte first. Example: {&H0F, &H01} little-endian
            ' prints "010F".
            If endianness = Endianness.LittleEndian Then
                System.Array.Reverse(data)
            End If

            For ix = 0 To data.Length - 1
                ' Convert.ToString for a Byte accepts only bases 2, 8, 10 and 16. Any other base
                ' throws ArgumentException.
                stringValue = Convert.ToString(data(ix), base)
                If uppercase Then stringValue = stringValue.ToUpper()
                ' Every byte after the first is always padded to the width of the largest byte in
                ' the base, so digits of adjacent bytes never run together. padLeft affects only
                ' the first byte. Example: without it, the bytes above print "10F".
                If ix > 0 OrElse padLeft Then
                    stringValue = stringValue.PadLeft(Convert.ToString(Byte.MaxValue, base).Length, "0"c)
                End If
                resultingString &= stringValue
            Next

            Return resultingString

        End Function

#End Region

#Region " Private methods "

        ''' <summary>
        ''' Convert a given <paramref name="size"/>-bytes from a given byte array
        ''' starting at a particular offset to a 64-bit signed integer
        ''' </summary>
        ''' <param name="bytes">
        ''' The byte array to convert
        ''' </param>
        ''' <param name="startIndex">
        ''' The offset of the first byte to convert
        ''' </param>
        ''' <param name="size">
        ''' The number of bytes to use to get the value
        ''' </param>
        ''' <param name="signed">
        ''' If true, the function returns a signed integer.  Otherwise
        ''' it always returns a positive number.
        ''' </param>
        ''' <param name="endianness">
        ''' Specifies the endianness of bytes to convert
        ''' </param>
        ''' <returns>
        ''' The 64-bit integer value
        ''' </returns>
        Private Shared Function ConvertBytesToLong(ByVal bytes As Byte(), ByVal startIndex As Integer,
                                                   ByVal size As Int32, ByVal signed As Boolean, ByVal endianness As Endianness) As Long
            Dim value As Long = 0L
            Dim negative As Boolean

            ' Bytes are folded in from most to least significant: in array order for big-endian,
            ' and from the end of the range for little-endian. Any value other than BigEndian is
            ' read as little-endian. Example: {&H34, &H12} little-endian gives &H1234. Reading
            ' past the array throws IndexOutOfRangeException.
            For ix = 0 To size - 1
                If endianness = Endianness.BigEndian Then
                    value = (value << 8) Or bytes(startIndex + ix)
                Else
                    value = (value << 8) Or bytes(startIndex + (size - ix - 1))
                End If
            Next

            ' The sign bit is the top bit of the most significant byte. That byte comes first in
            ' big-endian and last in little-endian.
            If signed Then
                If endianness = Endianness.BigEndian Then
                    negative = (bytes(startIndex) And &H80) <> 0
                Else
                    negative = (bytes(startIndex + size - 1) And &H80) <> 0
                End If
            End If

            ' Below 8 bytes the folded value is still positive, so subtracting 2^(size*8) turns it
            ' into two's complement. Example: {&HFE, &HFF} little-endian folds to 65534, and 65534
            ' - 65536 = -2. With 8 bytes the shifts already set the Long's sign bit, so the value
            ' is negative and the test below leaves it unchanged.
            If negative Then
                Dim maxVal = Math.Pow(2, (size * 8))
                If value >= maxVal / 2 Then
                    value = -(CLng(maxVal) - value)
                End If
            End If

            Return value

        End Function

        ''' <summary>
        ''' Converts <paramref name="size"/> bytes of a given byte array starting
        ''' at a particular offset to double precision (for size = 8) or
        ''' single precision value (for size = 4)
        ''' </summary>
        ''' <param name="bytes">The source bytes to convert</param>
        ''' <param name="startIndex">The offset of the first byte to convert</param>
        ''' <param name="size">The number of bytes to convert</param>
        ''' <param name="endianness">Endianness of the bytes</param>
        ''' <returns>Double or Single precision</returns>
        Private Shared Function ConvertBytesToDouble(ByVal bytes As Byte(), ByVal startIndex As Integer,
                                                     ByVal size As Integer, ByVal endianness As Endianness) As Double
            Dim data((size - 1)) As Byte

            ' The copy keeps the reversal away from the caller's array. Array.Copy throws
            ' ArgumentException when fewer than size bytes follow startIndex.
            Array.Copy(bytes, startIndex, data, 0, size)

            ' BitConverter reads in host byte order. Only BigEndian input is reversed, which
            ' matches a little-endian host.
            If endianness = Endianness.BigEndian Then
                Array.Reverse(data)
            End If

            If size = 4 Then
                Return BitConverter.ToSingle(data, 0)
            Else
                Return BitConverter.ToDouble(data, 0)
            End If

        End Function

        ''' <summary>
        ''' Converts an signed integer to an array bytes (of a given size)
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="size">The number of bytes to use to set the long value</param>
        ''' <param name="endianness">Endianness of the resulting array of bytes</param>
        ''' <returns>The array of <paramref name="size"/> set to the <paramref name="value"/></returns>
        Private Overloads Shared Function ConvertLongToBytes(ByVal value As Long, ByVal size As Int32, ByVal endianness As Endianness) As Byte()
            Dim data((size - 1)) As Byte

            ' Produces the least significant byte first; big-endian fills the array from its end.
            ' Masking with &HFF keeps CByte within 0 to 255, so negative values never overflow it.
            For ix = 0 To size - 1
                If endianness = Endianness.BigEndian Then
                    data(size - ix - 1) = CByte(value And &HFF)
                Else
                    data(ix) = CByte(value And &HFF)
                End If
                ' Arithmetic shift: a negative value keeps shifting in 1 bits, so any bytes past
                ' the eighth become &HFF.
                value = value >> 8
            Next

            Return data

        End Function

        ''' <summary>
        ''' Converts an unsigned integer to an array bytes (of a given size)
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="size">The number of bytes to use to get the long value</param>
        ''' <param name="endianness">Endianness of the resulting array of bytes</param>
        ''' <returns>The array of size <paramref name="size"/></returns>
        Private Overloads Shared Function ConvertLongToBytes(ByVal value As ULong, ByVal size As Int32, ByVal endianness As Endianness) As Byte()
            Dim data((size - 1)) As Byte

            For ix = 0 To size - 1
                If endianness = Endianness.BigEndian Then
                    data(size - ix - 1) = CByte(value And &HFFUL)
                Else
                    data(ix) = CByte(value And &HFFUL)
                End If
                ' Logical shift on ULong: any bytes past the eighth become 0.
                value = value >> 8
            Next

            Return data
        End Function

        ''' <summary>
        ''' Converts double to an array bytes (of a given size)
        ''' </summary>
        ''' <param name="value">The value to convert</param>
        ''' <param name="size">Size of the byte array (either 4 or 8 bytes)</param>
        ''' <param name="endianness">Endianness of the resulting array of bytes</param>
        ''' <returns>The array of size <paramref name="size"/></returns>
        Private Shared Function ConvertDoubleToBytes(ByVal value As Double, ByVal size As Int32, ByVal endianness As Endianness) As Byte()
            Dim data() As Byte

            ' Size 4 narrows to Single first. Extra precision is rounded away, and a Double beyond
            ' Single range becomes infinity. Any size other than 4 yields 8 bytes.
            If size = 4 Then
                data = BitConverter.GetBytes(CType(value, Single))
            Else
                data = BitConverter.GetBytes(value)
            End If

            ' BitConverter.GetBytes returns host byte order. Only big-endian output is reversed.
            If endianness = Endianness.BigEndian Then
                Array.Reverse(data)
            End If

            Return data

        End Function

#End Region

    End Class
End Namespace
