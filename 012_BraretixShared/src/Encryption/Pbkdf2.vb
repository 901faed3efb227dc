' Derives key bytes by PBKDF2. The constructor keys the given HMAC object with the password, so
' that object is changed for any other user of it. GetBytes fills a buffer with blocks from
' ComputeBlock, numbered from 1, and hands out the front of that buffer. The block number and the
' leftover bytes carry over between calls, so two calls of 16 bytes return the same bytes as one
' call of 32.
Imports System.Security.Cryptography

Namespace Encryption
    ''' <summary>
    ''' PBKDF2 key derivation (RFC 2898) over any HMAC, for example HMACSHA256. Successive
    ''' GetBytes calls continue the same derived stream.
    ''' </summary>
    Public Class Pbkdf2

        Private m_Algorithm As HMAC
        Private m_Salt As Byte()
        Private m_Iterations As Integer
        ''' <summary>
        ''' Numbering starts at 1, as INT(i) does in the spec; starting at 0 would give a different
        ''' stream.
        ''' </summary>
        Private m_BlockIndex As Integer = 1
        ''' <summary>
        ''' Derived bytes not yet returned; they are the start of the next GetBytes result.
        ''' </summary>
        Private m_Buffer As New List(Of Byte)

        Public Sub New(ByVal algorithm As HMAC, ByVal password As Byte(), ByVal salt As Byte(), ByVal iterations As Integer)
            m_Algorithm = algorithm
            m_Algorithm.Key = password
            m_Salt = salt
            m_Iterations = iterations
        End Sub

        Public Function GetBytes(ByVal count As Integer) As Byte()
            ' With HMACSHA256 each block is 32 bytes. GetBytes(40) computes blocks 1 and 2 (64
            ' bytes), returns 40 and keeps 24, so a following GetBytes(20) computes no new block.
            ' A count of 0 returns an empty array.
            While m_Buffer.Count < count
                m_Buffer.AddRange(ComputeBlock(m_BlockIndex))
                m_BlockIndex += 1
            End While

            Dim result As Byte() = m_Buffer.GetRange(0, count).ToArray()
            m_Buffer.RemoveRange(0, count)
            Return result
        End Function

        ''' <summary>
        ''' T(i) = U1 xor U2 xor ... Uc, with U1 = HMAC(salt + INT(i)) and Uj = HMAC(Uj-1).
        ''' </summary>
        Private Function ComputeBlock(ByVal index As Integer) As Byte()
            ' A VB array bound is the last index, so this holds the salt plus 4 bytes for the
            ' block number.
            Dim input(m_Salt.Length + 3) As Byte
            Buffer.BlockCopy(m_Salt, 0, input, 0, m_Salt.Length)
            ' The block number is written big-endian; block 1 becomes 00 00 00 01 after the salt.
            input(m_Salt.Length) = CByte((index >> 24) And &HFF)
            input(m_Salt.Length + 1) = CByte((index >> 16) And &HFF)
            input(m_Salt.Length + 2) = CByte((index >> 8) And &HFF)
            input(m_Salt.Length + 3) = CByte(index And &HFF)

            Dim u As Byte() = m_Algorithm.ComputeHash(input)
            ' The copy keeps u unchanged by the XOR, because u is the input of the next hash.
            Dim block As Byte() = DirectCast(u.Clone(), Byte())
            ' With an iteration count of 1 or less the loop does not run and the block is U1
            ' alone.
            For iteration As Integer = 2 To m_Iterations
                u = m_Algorithm.ComputeHash(u)
                For i As Integer = 0 To block.Length - 1
                    block(i) = block(i) Xor u(i)
                Next
            Next
            Return block
        End Function

    End Class
End Namespace
