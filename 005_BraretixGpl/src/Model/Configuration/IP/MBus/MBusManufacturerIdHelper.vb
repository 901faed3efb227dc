' Converts M-Bus manufacturer IDs between a 16-bit value and text: three letters packed as 5-bit
' codes, A as 1 through Z as 26, or four hexadecimal digits when the value does not spell three
' letters. Both string paths upper-case and validate the input first, throwing ArgumentException
' on anything else.
Namespace Model.Configuration.IP.MBus

    Public Class MBusManufacturerIdHelper

        Public Shared Function ConvertManufacturerIdFromValue(id As UInt16) As String
            ' Bits 14-10, 9-5 and 4-0 each hold one letter offset from 64, so &H0443 gives 1, 2
            ' and 3, which is 'ABC'; bit 15 is ignored.
            Dim c0 As Char = ChrW(((id And &H7C00) >> 10) + 64)
            Dim c1 As Char = ChrW(((id And &H3E0) >> 5) + 64)
            Dim c2 As Char = ChrW((id And &H1F) + 64)

            If IsValidChar(c0) AndAlso IsValidChar(c1) AndAlso IsValidChar(c2) Then
                Return New String({c0, c1, c2})
            Else
                ' A field of 0 or above 26 yields a character outside A-Z, so the value falls back
                ' to four hex digits; for example 0 gives '0000'.
                Return String.Format("{0:X4}", id)
            End If
        End Function

        Public Shared Function ConvertManufacturerIdFromString(id As String) As UInt16
            id = id.ToUpperInvariant()
            ValidateManufacturerIdString(id)
            ' Validation above leaves only lengths 3 and 4 here; a three-letter id reverses the
            ' packing, so 'abc' becomes 1091.
            If id.Length = 3 Then
                Return CUShort(((AscW(id(0)) - 64) << 10) + ((AscW(id(1)) - 64) << 5) + (AscW(id(2)) - 64))
            ElseIf id.Length = 4 Then
                Return Convert.ToUInt16(id, 16)
            End If
        End Function

        Public Shared Sub ValidateManufacturerIdString(ByVal id As String)
            id = id.ToUpperInvariant()
            If id.Length = 3 Then
                If Not IsValidChar(id(0)) OrElse Not IsValidChar(id(1)) OrElse Not IsValidChar(id(2)) Then
                    Throw New ArgumentException("Manufacturer ID characters must all be letters or 4 hexadecimal characters (0-9, A-F).")
                End If
            ElseIf id.Length = 4 Then
                Try
                    Convert.ToUInt16(id, 16)
                Catch ex As Exception ' Do not specify the exception as it is implementation-specific
                    Throw New ArgumentException($"Manufacturer ID value '{id}' contains invalid hexadecimal characters.")
                End Try
            Else
                Throw New ArgumentException("Manufacturer ID can either be 3 letters (AAA-ZZZ) or 4 hexadecimal characters (0-9, A-F).")
            End If
        End Sub

        ''' <summary>
        ''' Accepts only 'A' to 'Z'; string inputs are upper-cased before reaching this check.
        ''' </summary>
        Private Shared Function IsValidChar(c As Char) As Boolean
            Return c >= "A"c AndAlso c <= "Z"c
        End Function

    End Class

End Namespace
