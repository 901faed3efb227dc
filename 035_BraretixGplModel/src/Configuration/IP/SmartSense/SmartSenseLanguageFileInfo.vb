' Holds one language file's identifying attributes and its full XML text, and computes a CRC-32
' checksum of that text once at construction. Callers can then compare content by checksum without
' hashing it again.
Namespace Configuration.IP.SmartSense
    Public Class SmartSenseLanguageFileInfo

#Region " Properties "

        Public ReadOnly Property Key As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Content As String
        Public ReadOnly Property ContentCrc As UInt32

#End Region

#Region " Constructor "

        Public Sub New(key As String, name As String, displayName As String, content As String)

            _Key = key
            _Name = name
            _DisplayName = displayName
            _Content = content
            ' Hashes the Content property, so this must stay after _Content is assigned. A null
            ' content makes Encoding.UTF8.GetBytes throw, so the constructor fails.
            _ContentCrc = ComputeContentCrc(Me.Content)

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' The checksum is over the UTF-8 bytes of the text. Two files that differ only in
        ''' whitespace or attribute formatting therefore get different values.
        ''' </summary>
        Private Function ComputeContentCrc(content As String) As UInt32
            Dim contentBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(content)
            Dim crc32 As New Braretix.Shared.Encryption.CRC32()
            Dim contentHash As Byte() = crc32.ComputeHash(contentBytes)

            Return Braretix.Shared.Tools.BinaryConverter.ToUInt32(contentHash)
        End Function

#End Region

#Region " Override "

        Public Overrides Function ToString() As String
            Return Name
        End Function

#End Region

    End Class
End Namespace
