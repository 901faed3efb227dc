' Computes a 16-bit CRC over a byte array one bit at a time. Each byte is bit-reversed and shifted
' MSB-first into a register, and the polynomial is XORed in whenever a set bit leaves the top.
' Finalisation feeds 16 zero bits, reflects the result and XORs it with zero. The running register
' lives in m_crc, so it accumulates across calls.
Namespace Compilation
    Public Class CRC16
        Private m_cm_xorout As UInteger = 0
        Private m_crc As UInteger = 0
        Private m_crcInit As UInteger = 0
        Private m_poly As UInteger = 0
        Private m_reflectIn As Boolean = False
        Private m_reflectOut As Boolean = False
        Private m_width As Integer = 0

        Public Sub New()
            Me.m_width = 16
            Me.m_poly = &H8005
            Me.m_reflectIn = True
            Me.m_reflectOut = True
            Me.m_cm_xorout = 0
            Me.m_crc = 0
            Me.m_crcInit = 0
        End Sub

        ''' <summary>
        ''' m_crc is not reset here, so a second call on the same instance continues from the
        ''' register the first buffer left, not from m_crcInit.
        ''' </summary>
        Public Function GetBufferCrc(buffer As Byte()) As UInteger
            For i As Integer = 0 To buffer.Length - 1
                Me.ProceedOneByte(CByte(buffer.GetValue(i)))
            Next
            Return Me.CalcCRC()
        End Function

        Private Function CalcCRC() As UInteger
            Dim crc_out As UInteger
            Dim width As Integer = Me.m_width
            Dim crc As UInteger = Me.m_crc
            ' For width 16 this runs j = 0 to 1 and pushes two zero bytes, so every message bit
            ' has passed through the register before it is read; CalcCRC works on a copy and
            ' leaves m_crc untouched.
            For j As Integer = 0 To CInt((width / 8) - 1)
                crc = Me.OneByte(crc, CByte(0), 8)
            Next
            If ((width Mod 8) <> 0) Then
                crc = Me.OneByte(crc, CByte(0), (width Mod 8))
            End If
            If Me.m_reflectOut Then
                crc_out = Me.m_cm_xorout Xor Me.Reflect(crc, Me.m_width)
            Else
                crc_out = Me.m_cm_xorout Xor crc
            End If
            Return crc_out
        End Function

        Private Function Bitmask(offset As Integer) As UInteger
            Return (CUInt(1) << offset)
        End Function

        Private Function OneByte(startcrc As UInteger, b As Byte, width As Integer) As UInteger
            Dim topbit As UInteger = Me.Bitmask(Me.m_width - 1)
            Dim newbit As UInteger = CUInt(b)
            If Me.m_reflectIn Then
                ' Reflection makes the byte's bit 0 enter the register first; for example,
                ' Reflect(&H01, 8) gives &H80.
                newbit = CByte(Me.Reflect(newbit, 8))
            End If
            Dim i As Integer = 0
            While i < width
                Dim currentBit As UInteger = (startcrc And topbit)
                startcrc = (startcrc << 1)
                Dim newBit2 As UInteger = (newbit And Me.Bitmask((width - 1 - i)))
                If (newBit2 <> 0) Then
                    newBit2 = 1
                End If
                startcrc = startcrc Or newBit2
                If (currentBit <> 0) Then
                    startcrc = startcrc Xor Me.m_poly
                End If
                ' Keeps the register to m_width bits: WideMask(16) is ((1 << 15) - 1) << 1 Or 1 =
                ' &HFFFF, which drops the bit shifted past bit 15.
                startcrc = (startcrc And Me.WideMask(Me.m_width))
                i += 1
            End While
            Return startcrc
        End Function

        Private Sub ProceedOneByte(b As Byte)
            Me.m_crc = Me.OneByte(Me.m_crc, b, 8)
        End Sub

        Private Function Reflect(v As UInteger, b As Integer) As UInteger
            Dim res As UInteger = v
            Dim i As Integer = 0
            While i < b
                If ((res And CUInt(1)) <> 0) Then
                    v = (v Or Me.Bitmask((b - 1 - i)))
                Else
                    v = (v And Not Me.Bitmask((b - 1 - i)))
                End If
                res = (res >> 1)
                i += 1
            End While
            Return v
        End Function

        Private Function WideMask(width As Integer) As UInteger
            Return CUInt(((1 << (width - 1)) - 1) << 1 Or 1)
        End Function

    End Class
End Namespace
