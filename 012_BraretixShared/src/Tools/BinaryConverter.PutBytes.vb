Namespace Tools

    Partial Class BinaryConverter

        ''' <summary>
        ''' Put the little-endian byte representation of a given <b>Int32</b> value into an
        ''' existing byte array at a prescribed initial index (the byte order of GetBytes(Int32)).
        ''' </summary>
        <CLSCompliant(False)>
        Public Shared Sub PutBytes(ByVal value As Int32, ByRef bytes As Byte(), ByVal startIndex As Integer)
            PutBytes(value, bytes, startIndex, Endianness.LittleEndian)
        End Sub

    End Class

End Namespace
