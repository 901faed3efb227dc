' Obscures text reversibly: SimpleEncrypt takes the UTF-16 little-endian bytes, complements every
' bit and Base64-encodes them, and SimpleDecrypt undoes those steps in reverse order. For example,
' "A" has bytes &H41, &H00, which become &HBE, &HFF and then "vv8=".
Imports System.Text

Namespace Encryption
    Public NotInheritable Class SimpleEncryptionManager
        Private Sub New()
        End Sub
        Public Shared Function SimpleEncrypt(ByVal stringToEncrypt As String) As String
            ' In Visual Basic Nothing compares equal to String.Empty, so a Nothing argument also
            ' returns an empty string.
            If stringToEncrypt = String.Empty Then
                Return String.Empty
            End If
            Dim result As String = ""
            Dim byteString As Byte() = Encoding.Unicode.GetBytes(stringToEncrypt)


            For i As Integer = 0 To byteString.Length - 1
                byteString(i) = Not byteString(i)
            Next
            Try
                result &= Convert.ToBase64String(byteString)

                Return result
            Catch ex As FormatException
                Return String.Empty
            End Try
        End Function

        Public Shared Function SimpleDecrypt(ByVal encryptedString As String) As String
            If encryptedString = String.Empty Then
                Return String.Empty
            End If
            Dim str As String

            Dim byteString As Byte()
            Try
                byteString = Convert.FromBase64String(encryptedString)
            Catch ex As FormatException
                Return String.Empty
            End Try


            For i As Integer = 0 To byteString.Length - 1
                byteString(i) = Not byteString(i)
            Next

            str = Encoding.Unicode.GetString(byteString)

            Return str
        End Function
    End Class
End Namespace
