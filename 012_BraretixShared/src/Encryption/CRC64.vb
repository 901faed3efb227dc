' Computes a configurable 64-bit CRC through HashAlgorithm, so the base class routes input bytes
' into HashCore and takes the digest from HashFinal. The constructors store the polynomial,
' starting value, final XOR and reflection flags in read-only fields. Initialize resets the
' register m_Hash from the starting value and builds the 256-entry table only when none exists
' yet. HashCore updates m_Hash one byte at a time by table lookup, and HashFinal reflects, XORs
' and splits the register into eight bytes in the chosen order.
Imports System.Security.Cryptography
Imports Braretix.[Shared].Tools

Namespace Encryption
    Public NotInheritable Class CRC64
        Inherits HashAlgorithm

        Private Const BitsInByte As Integer = 8
        Private Const BytesInHash As Integer = 8
        Private Const BitsInHash As Integer = 64
        Private Const ByteMask As ULong = 255UL
        Public Const EcmaPolynomial As ULong = 4823603603198064275UL
        Public Const IsoPolynomial As ULong = 27UL

        Private ReadOnly m_InitialHash As ULong
        Private ReadOnly m_XorOut As ULong
        Private ReadOnly m_Polynomial As ULong
        Private ReadOnly m_ReflectInput As Boolean
        Private ReadOnly m_ReflectOutput As Boolean
        Private m_Hash As ULong
        Private m_Table As ULong()
        Private m_OutputEndianness As Endianness = Endianness.BigEndian

        Public ReadOnly Property InitialHash() As Long
            Get
                ' The bit pattern is reinterpreted as signed, so an all-ones starting value reads
                ' back as -1.
                Return BitConverter.ToInt64(BitConverter.GetBytes(m_InitialHash), 0)
            End Get
        End Property

        Public ReadOnly Property Polynomial() As Long
            Get
                Return CLng(m_Polynomial)
            End Get
        End Property

        Public ReadOnly Property ReflectInput() As Boolean
            Get
                Return m_ReflectInput
            End Get
        End Property

        Public ReadOnly Property ReflectOutput() As Boolean
            Get
                Return m_ReflectOutput
            End Get
        End Property

        Public ReadOnly Property XorOut() As Long
            Get
                Return BitConverter.ToInt64(BitConverter.GetBytes(m_XorOut), 0)
            End Get
        End Property

        Public Property OutputEndianness() As Endianness
            Get
                Return m_OutputEndianness
            End Get
            Set(ByVal value As Endianness)
                m_OutputEndianness = value
            End Set
        End Property

        Public Sub New()
            ' Defaults to the ECMA polynomial with all-ones starting value and final XOR and both
            ' reflections on.
            Me.New(EcmaPolynomial)
        End Sub

        Public Sub New(ByVal polynomial As ULong)
            Me.New(polynomial, &HFFFFFFFFFFFFFFFFUL)
        End Sub

        Public Sub New(ByVal polynomial As ULong, ByVal initialHash As ULong)
            Me.New(polynomial, initialHash, initialHash)
        End Sub

        Public Sub New(ByVal polynomial As ULong, ByVal initialHash As ULong, ByVal xorOut As ULong)
            Me.New(polynomial, initialHash, xorOut, True, True)
        End Sub

        Public Sub New(ByVal polynomial As ULong, ByVal initialHash As ULong, ByVal xorOut As ULong, ByVal reflectInput As Boolean, ByVal reflectOutput As Boolean)
            m_Polynomial = polynomial
            m_InitialHash = initialHash
            m_XorOut = xorOut
            m_ReflectInput = reflectInput
            m_ReflectOutput = reflectOutput
            HashSizeValue = BitsInHash
            Initialize()
        End Sub

        Public Overrides Sub Initialize()
            ' With reflected input the seed is bit-reversed to match the register's reversed
            ' layout; IIf evaluates ReflectBits even when it is not chosen.
            m_Hash = CULng(IIf(m_ReflectInput, ReflectBits(m_InitialHash, BitsInHash), m_InitialHash))

            If m_Table Is Nothing Then
                BuildLookupTable()
            End If
        End Sub

        Protected Overrides Sub HashCore(ByVal array As Byte(), ByVal ibStart As Integer, ByVal cbSize As Integer)
            ' The constructor already calls Initialize; this check remains as a guard for a first
            ' call. Later messages depend on Initialize being called between them to reset the
            ' register.
            If m_Table Is Nothing Then
                Initialize()
            End If

            Dim index As Integer

            If m_ReflectInput Then
                For i As Integer = ibStart To ibStart + cbSize - 1
                    ' Reflected form indexes with the low byte and shifts right, so new bits enter
                    ' at the bottom.
                    index = CInt((m_Hash Xor array(i)) And ByteMask)
                    m_Hash = (m_Hash >> BitsInByte) Xor m_Table(index)
                Next
            Else
                For i As Integer = ibStart To ibStart + cbSize - 1
                    ' Normal form indexes with bits 56 to 63; the left shift drops the byte
                    ' leaving the top of the ULong.
                    index = CInt(((m_Hash >> (BitsInHash - BitsInByte)) Xor array(i)) And ByteMask)
                    m_Hash = (m_Hash << BitsInByte) Xor m_Table(index)
                Next
            End If
        End Sub

        Protected Overrides Function HashFinal() As Byte()
            ' Exactly one of the two flags set means the register's bit order differs from the
            ' output's, so it is reversed.
            If m_ReflectInput Xor m_ReflectOutput Then
                m_Hash = ReflectBits(m_Hash, BitsInHash)
            End If

            ' m_Hash is now the finished value; hashing more data needs Initialize to reseed it.
            m_Hash = m_Hash Xor m_XorOut

            Dim result(BytesInHash - 1) As Byte
            Dim i As Integer = 0
            Dim shift As Integer = BitsInHash - BitsInByte

            ' Shift steps 56, 48 and so on down to 0, emitting the most significant byte first;
            ' LittleEndian output reverses the eight bytes.
            While i < result.Length
                result(i) = CByte((m_Hash >> shift) And ByteMask)
                i += 1
                shift -= BitsInByte
            End While

            If m_OutputEndianness = Endianness.LittleEndian Then
                Array.Reverse(result)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Mirrors the lowest count bits: ReflectBits(&amp;H3, 8) gives &amp;HC0, and bits above
        ''' count stay as they were in value.
        ''' </summary>
        Private Shared Function ReflectBits(ByVal value As ULong, ByVal count As Integer) As ULong
            Dim result As ULong = value

            For i As Integer = 1 To count
                If (value And 1UL) = 1UL Then
                    result = result Or (1UL << (count - i))
                Else
                    result = result And Not (1UL << (count - i))
                End If

                value >>= 1
            Next

            Return result
        End Function

        Private Sub BuildLookupTable()
            m_Table = New ULong(255) {}

            For i As Integer = 0 To m_Table.Length - 1
                Dim entry As ULong = CULng(IIf(m_ReflectInput, ReflectBits(CULng(i), BitsInByte), CULng(i)))
                ' The index sits in the top byte so each step can test bit 63.
                entry <<= BitsInHash - BitsInByte

                For bit As Integer = 0 To 7
                    If (entry And &H8000000000000000UL) <> 0UL Then
                        entry = (entry << 1) Xor m_Polynomial
                    Else
                        entry <<= 1
                    End If
                Next

                ' Reflecting both index and entry turns the MSB-first division into the table for
                ' reflected, right-shifting use.
                m_Table(i) = CULng(IIf(m_ReflectInput, ReflectBits(entry, BitsInHash), entry))
            Next
        End Sub
    End Class
End Namespace
