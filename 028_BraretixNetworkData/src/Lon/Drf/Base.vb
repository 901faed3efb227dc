' Keeps a configuration value as a byte buffer with a parallel baseline copy, so edits can be
' detected, saved or undone as whole buffers, byte ranges or bit fields. Readers and writers
' address bits with bit 0 as the most significant bit of a byte. A single-level transaction
' snapshots the buffer so that a group of writes can be undone together. A shared helper resizes
' byte arrays, with sign extension when right-aligned. ReferenceNodeInfo copies another NodeInfo's
' layout fields and keeps that instance reachable.
Imports System.Runtime.InteropServices
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports RALNEZO.Shared

Namespace Lon.Drf
Public Class RawValueHolder
    ''' <summary>
    ''' Baseline that HasChanged, Save, Cancel and the byte and bit variants compare against or copy
    ''' to; constructors and SetSize keep it the same length as m_RawValue.
    ''' </summary>
    Private m_InitialRawValue As Byte()
    Private m_RawValue As Byte()
    Private m_InTransaction As Boolean
    ''' <summary>
    ''' Snapshot taken by StartTransaction; it is only meaningful while m_InTransaction is True.
    ''' </summary>
    Private m_BackupBytes As Byte()
    Private m_Refreshing As Boolean
    ''' <summary>
    ''' Set by any write that actually changes bytes or bits; it stays False after construction
    ''' until a write or MarkAsInitialized.
    ''' </summary>
    Private m_Initialized As Boolean

    Public ReadOnly Property RawValue() As Byte()
        Get
            Return m_RawValue
        End Get
    End Property

    Public ReadOnly Property InitialRawValue() As Byte()
        Get
            Return m_InitialRawValue
        End Get
    End Property

    Public ReadOnly Property InTransaction() As Boolean
        Get
            Return m_InTransaction
        End Get
    End Property

    Public ReadOnly Property Initialized() As Boolean
        Get
            Return m_Initialized
        End Get
    End Property

    Friend Property Refreshing() As Boolean
        Get
            Return m_Refreshing
        End Get
        Set(ByVal value As Boolean)
            m_Refreshing = value
        End Set
    End Property

    Public ReadOnly Property RawValueLength() As Integer
        Get
            Return m_RawValue.Length
        End Get
    End Property

    ''' <summary>
    ''' Both buffers start zero-filled and equal, so HasChanged is False; size 0 gives empty
    ''' buffers.
    ''' </summary>
    Public Sub New(ByVal size As Integer)
        ReDim m_RawValue(size - 1)
        ReDim m_InitialRawValue(size - 1)
    End Sub

    ''' <summary>
    ''' The input is copied into both buffers, so the caller's array is not shared; Nothing is
    ''' treated as empty.
    ''' </summary>
    Public Sub New(ByVal bytes As Byte())
        If bytes Is Nothing Then
            bytes = New Byte() {}
        End If

        ReDim m_RawValue(bytes.Length - 1)
        ReDim m_InitialRawValue(bytes.Length - 1)

        Array.Copy(bytes, m_InitialRawValue, bytes.Length)
        Array.Copy(bytes, m_RawValue, bytes.Length)
    End Sub

    ''' <summary>
    ''' The length is clipped to the buffer end. For example, with 4 bytes, startIndex 3 and length
    ''' 5, one byte is returned. A negative result yields an empty array.
    ''' </summary>
    Public Function GetBytes(ByVal startIndex As Integer, ByVal length As Integer) As Byte()
        If startIndex + length > m_RawValue.Length Then
            length = m_RawValue.Length - startIndex
        End If

        If length < 0 Then length = 0

        Dim bytes(length - 1) As Byte
        If length > 0 Then
            Array.Copy(m_RawValue, startIndex, bytes, 0, length)
        End If

        Return bytes
    End Function

    ''' <summary>
    ''' Reads a field of length bits starting at startBit, where bit 0 is the MSB. For example,
    ''' &amp;HB4 (10110100) with startBit 2 and length 3 shifts right by 3 to 22, and masking with 7
    ''' gives 6. An index past the end reads as 0.
    ''' </summary>
    Public Function GetBits(ByVal byteIndex As Integer, ByVal startBit As Integer, ByVal length As Integer) As Byte
        Dim value As Byte

        If byteIndex >= m_RawValue.Length Then
            Return 0
        End If

        value = m_RawValue(byteIndex)

        'Shift-right to start at Bit 0
        value = value >> (8 - (startBit + length))

        'mask the bits that are not part of the data length.
        value = value And (Math.Pow(2, length) - 1)
        Return value
    End Function

    ''' <summary>
    ''' Clips the length against both arrays and both start offsets; Initialized is set only if at
    ''' least one byte is copied.
    ''' </summary>
    Public Sub WriteBytes(ByVal value As Byte(), ByVal sourceStartIndex As Integer, ByVal destinationStartIndex As Integer, ByVal length As Integer)
        If value Is Nothing Then Return

        If length > value.Length Then length = value.Length
        If length > m_RawValue.Length Then length = m_RawValue.Length

        If length + sourceStartIndex > value.Length Then
            length = value.Length - sourceStartIndex
        End If

        If length + destinationStartIndex > m_RawValue.Length Then
            length = m_RawValue.Length - destinationStartIndex
        End If

        If length <= 0 Then Return

        Array.Copy(value, sourceStartIndex, m_RawValue, destinationStartIndex, length)
        m_Initialized = True
    End Sub

    ''' <summary>
    ''' The value must fit in length bits, because it is shifted and ORed in without masking. With
    ''' startBit 2 and length 3 the mask is &amp;HC7, so bits 2 to 4 are cleared; value 5 becomes 5
    ''' &lt;&lt; 3 = &amp;H28 before the OR.
    ''' </summary>
    Public Sub WriteBits(ByVal value As Byte, ByVal destinationByteIndex As Integer, ByVal startBit As Integer, ByVal length As Integer)
        Dim byteMask As Byte
        Dim byteValue As Byte

        'Shift bits from left to right so the value is positionned at the startBit evaluated.
        value = value << (8 - (startBit + length))

        byteMask = Not (CLng(Math.Pow(2, length) - 1) << (8 - startBit - length)) And &HFF
        byteValue = m_RawValue(destinationByteIndex)
        byteValue = (byteValue And byteMask) Or value
        m_RawValue(destinationByteIndex) = byteValue
        m_Initialized = True
    End Sub

    ''' <summary>
    ''' Replaces both buffers with zeroed arrays, discarding their contents; it changes neither the
    ''' Initialized nor the transaction state.
    ''' </summary>
    Friend Sub SetSize(ByVal size As Integer)
        ReDim m_RawValue(size - 1)
        ReDim m_InitialRawValue(size - 1)
    End Sub

    ''' <summary>
    ''' StartTransaction / Commit / RollbackTransaction are responsible
    ''' of modifying the state of the internal value whether it is
    ''' in the local LonWorks datastore or not.
    ''' </summary>
    Public Sub StartTransaction()
        ' A repeated start while already in a transaction keeps the first snapshot, so a rollback
        ' returns to the outermost starting point.
        If Not m_InTransaction Then
            ReDim m_BackupBytes(m_RawValue.Length - 1)
            Array.Copy(m_RawValue, m_BackupBytes, m_RawValue.Length)
            m_InTransaction = True
        End If
    End Sub

    Public Sub CommitTransaction()
        If m_InTransaction Then
            m_BackupBytes = Nothing
            m_InTransaction = False
        End If
    End Sub

    Public Sub RollbackTransaction()
        If m_InTransaction Then
            ' Restores the bytes in place, so references to RawValue held by callers see the
            ' rollback.
            Array.Copy(m_BackupBytes, m_RawValue, m_BackupBytes.Length)
            m_InTransaction = False
        End If
    End Sub

    ''' <summary>
    ''' Method HasChanged
    ''' Compares the initial value to its current value to determine if a CP value has changed.
    ''' </summary>
    ''' <returns>True if the value has changed, False otherwise.</returns>
    Public Function HasChanged() As Boolean
        ' The loop relies on both buffers having equal length, which the constructors and SetSize
        ' maintain.
        If m_InitialRawValue Is Nothing Then
            Return False
        End If

        For i As Integer = 0 To m_RawValue.Length - 1
            If m_RawValue(i) <> m_InitialRawValue(i) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' After this, HasChanged returns False until the next write.
    ''' </summary>
    Public Sub Save()
        Array.Copy(m_RawValue, m_InitialRawValue, m_RawValue.Length)
    End Sub

    Public Sub Cancel()
        If m_InitialRawValue IsNot Nothing Then
            Array.Copy(m_InitialRawValue, m_RawValue, m_InitialRawValue.Length)
        End If
    End Sub

    Public Sub CancelBytes(ByVal startIndex As Integer, ByVal length As Integer)
        If m_InitialRawValue IsNot Nothing Then
            Array.Copy(m_InitialRawValue, startIndex, m_RawValue, startIndex, length)
        End If
    End Sub

    Public Sub SaveBytes(ByVal startIndex As Integer, ByVal length As Integer)
        If m_InitialRawValue IsNot Nothing Then
            Array.Copy(m_RawValue, startIndex, m_InitialRawValue, startIndex, length)
        End If
    End Sub

    ''' <summary>
    ''' Extracts the field from the current byte and merges it into the baseline byte at the same
    ''' position, leaving the other baseline bits untouched. That field then no longer counts as
    ''' changed.
    ''' </summary>
    Public Sub SaveBits(ByVal byteIndex As Integer, ByVal startBit As Integer, ByVal length As Integer)
        If m_InitialRawValue IsNot Nothing Then
            Dim value As Byte = m_RawValue(byteIndex)
            value = value >> (8 - (startBit + length))
            value = value And (Math.Pow(2, length) - 1)

            Dim byteMask As Byte
            Dim byteValue As Byte

            byteMask = Not (CLng(Math.Pow(2, length) - 1) << (8 - startBit - length)) And &HFF
            byteValue = m_InitialRawValue(byteIndex)
            byteValue = (byteValue And byteMask) Or (value << (8 - (startBit + length)))
            m_InitialRawValue(byteIndex) = byteValue
        End If
    End Sub

    ''' <summary>
    ''' Reads the field from the baseline and writes it back through WriteBits, which also marks the
    ''' holder Initialized.
    ''' </summary>
    Public Sub CancelBits(ByVal byteIndex As Integer, ByVal startBit As Integer, ByVal length As Integer)
        If m_InitialRawValue IsNot Nothing Then
            Dim value As Byte = m_InitialRawValue(byteIndex)
            value = value >> (8 - (startBit + length))
            value = value And (Math.Pow(2, length) - 1)
            WriteBits(value, byteIndex, startBit, length)
        End If
    End Sub

    ''' <summary>
    ''' When leftPadded, the value is right-aligned: the rightmost bytes are kept, and when signed
    ''' any added leading bytes copy the sign of the first copied byte, else they are zero. For
    ''' example, signed {&amp;H80, &amp;H01} at size 4 becomes {&amp;HFF, &amp;HFF, &amp;H80,
    ''' &amp;H01}, and {1, 2, 3} at size 2 becomes {2, 3}. Otherwise the bytes are left-aligned and
    ''' zero-padded or truncated at the end. Size 0 returns an empty array.
    ''' </summary>
    Public Shared Function GetRawValueOfSize(ByVal rawValue() As Byte, ByVal size As Integer, ByVal leftPadded As Boolean, ByVal signed As Boolean) As Byte()
        If rawValue Is Nothing Then rawValue = New Byte() {}

        If size < 0 Then Throw New ArgumentException("The size must be greater or equal to 0.", "size")

        Dim bytesToCopy As Integer = Math.Min(rawValue.Length, size)
        ' For signed {&H80, &H01} at size 4 and right-aligned, bytesToCopy is 2, destinationIndex
        ' is 2 and sourceIndex is 0, leaving indices 0 and 1 for padding.
        Dim destinationIndex As Integer = IIf(leftPadded, Math.Max(0, size - bytesToCopy), 0)
        Dim sourceIndex As Integer = IIf(leftPadded, Math.Max(0, rawValue.Length - size), 0)

        If bytesToCopy < 0 Then bytesToCopy = 0

        Dim newRawValue(size - 1) As Byte
        Array.Copy(rawValue, sourceIndex, newRawValue, destinationIndex, bytesToCopy)

        ' With nothing copied, the padding stays zero, and rawValue(sourceIndex) is never read
        ' from an empty array.
        If leftPadded AndAlso bytesToCopy > 0 Then
            For i As Integer = 0 To destinationIndex - 1
                If signed AndAlso rawValue(sourceIndex) >> 7 = 1 Then
                    newRawValue(i) = &HFF
                Else
                    newRawValue(i) = 0
                End If
            Next
        End If

        Return newRawValue
    End Function

    Public Shared Function GetRawValueOfSize(ByVal rawValue() As Byte, ByVal size As Integer) As Byte()
        Return GetRawValueOfSize(rawValue, size, False, False)
    End Function

    Friend Sub MarkAsInitialized()
        m_Initialized = True
    End Sub

    Friend Sub MarkAsUninitialized()
        m_Initialized = False
    End Sub
End Class

''' <summary>
''' A NodeInfo that copies another node's descriptive fields at construction and keeps the source
''' instance in ReferenceInfo.
''' </summary>
Public Class ReferenceNodeInfo
    Inherits NodeInfo

    Private m_ReferenceInfo As NodeInfo
    Public Property ReferenceInfo() As NodeInfo
        Get
            Return m_ReferenceInfo
        End Get
        Friend Set(ByVal value As NodeInfo)
            m_ReferenceInfo = value
        End Set
    End Property

    ''' <summary>
    ''' referenceInfo is dereferenced right away, so it must not be Nothing. Later changes to the
    ''' source's fields are not reflected in the copied values, only through ReferenceInfo.
    ''' </summary>
    Public Sub New(ByVal referenceInfo As NodeInfo)
        Me.TypeFile = referenceInfo.TypeFile
        Me.Type = referenceInfo.Type
        Me.Offset = referenceInfo.Offset
        Me.Size = referenceInfo.Size
        Me.Name = referenceInfo.Name
        Me.LangNameIndex = referenceInfo.LangNameIndex
        Me.LangNameScope = referenceInfo.LangNameScope
        Me.LangUnitIndex = referenceInfo.LangUnitIndex
        Me.LangUnitScope = referenceInfo.LangUnitScope
        Me.LangCommentIndex = referenceInfo.LangCommentIndex
        Me.LangCommentScope = referenceInfo.LangCommentScope
        Me.TypeIndex = referenceInfo.TypeIndex
        m_ReferenceInfo = referenceInfo
    End Sub
End Class
End Namespace
