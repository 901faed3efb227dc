' Stores the content of a database file in an LNS extension, spread over its three value slots,
' and uses the extension key as the file name. InternalSaveFile cuts the data into at most three
' chunks of up to MaximumValueLength bytes and writes them to Value1, Value2 and Value3 in that
' order. InternalLoadFile joins the slots back together in the same order. A slot the COM layer
' reports as not initialized reads as an empty array, so partly filled extensions still load.
Imports Braretix.Shared.Runtime
Imports NLog

Namespace Lon.Lns

    Public Class LnsDatabaseFile
        Inherits DatabaseFile

        ''' <summary>
        ''' Define the name of the file
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                Try
                    ' The file name is the key of the LNS extension.
                    Return m_LnsExtension.Key
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsExtension.Key = value
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Define the content of file.
        ''' </summary>
        Public Property Value1() As Byte()
            Get
                Try
                    Return CType(m_LnsExtension.Value1, Byte())
                Catch exception As System.Runtime.InteropServices.COMException
                    ' A slot that was never set reads as empty instead of failing. Any other COM
                    ' error is logged and rethrown.
                    If exception.ErrorCode = ErrorCodeValueNotInitialized Then
                        Return New Byte() {}
                    End If
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Get
            Set(ByVal value As Byte())
                Try
                    ' Assigning Nothing clears the slot in the extension.
                    m_LnsExtension.Value1 = CType(value, [Array])
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Set
        End Property

        Public Property Value2() As Byte()
            Get
                Try
                    ' Same read behaviour as Value1, for the second slot.
                    Return CType(m_LnsExtension.Value2, Byte())
                Catch exception As System.Runtime.InteropServices.COMException
                    If exception.ErrorCode = ErrorCodeValueNotInitialized Then
                        Return New Byte() {}
                    End If
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Get
            Set(ByVal value As Byte())
                Try
                    m_LnsExtension.Value2 = CType(value, [Array])
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Set
        End Property

        Public Property Value3() As Byte()
            Get
                Try
                    ' Same read behaviour as Value1, for the third slot.
                    Return CType(m_LnsExtension.Value3, Byte())
                Catch exception As System.Runtime.InteropServices.COMException
                    If exception.ErrorCode = ErrorCodeValueNotInitialized Then
                        Return New Byte() {}
                    End If
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Get
            Set(ByVal value As Byte())
                Try
                    m_LnsExtension.Value3 = CType(value, [Array])
                Catch exception As Exception
                    ErrorManager.LogErrorBackgroundOnly(exception)
                    Throw
                End Try
            End Set
        End Property

#Region "Implementation relative to DatabaseFile class"

        Private m_LnsExtension As Echelon.LNS.Interop.LcaExtension


        ''' <summary>
        ''' Wraps an LNS extension that already exists; the constructor does not create or change
        ''' it.
        ''' </summary>
        Public Sub New(ByVal owner As IDatabaseFileContainer, ByVal lnsExtension As Echelon.LNS.Interop.LcaExtension)
            MyBase.New(owner)
            m_LnsExtension = lnsExtension
        End Sub

        Protected Overrides Function InternalLoadFile() As Byte()
            Dim bytes() As Byte = {}
            Dim someBytes() As Byte

            ' A failure reading any of the slots ends the load.
            someBytes = Me.Value1
            ' Each slot is appended after the bytes gathered so far. With 3 bytes in Value1 and 2
            ' in Value2, the array grows to 5 and the second chunk lands at offset 3.
            If Not someBytes Is Nothing Then
                ReDim Preserve bytes(bytes.Length + someBytes.Length - 1)
                Array.Copy(someBytes, 0, bytes, bytes.Length - someBytes.Length, someBytes.Length)
            End If

            someBytes = Me.Value2
            If Not someBytes Is Nothing Then
                ReDim Preserve bytes(bytes.Length + someBytes.Length - 1)
                Array.Copy(someBytes, 0, bytes, bytes.Length - someBytes.Length, someBytes.Length)
            End If

            someBytes = Me.Value3
            If Not someBytes Is Nothing Then
                ReDim Preserve bytes(bytes.Length + someBytes.Length - 1)
                Array.Copy(someBytes, 0, bytes, bytes.Length - someBytes.Length, someBytes.Length)
            End If

            Return bytes

        End Function


        Protected Overrides Sub InternalSaveFile(ByVal data As Byte())

            ' Nothing is saved as empty data, which clears all three slots.
            If data Is Nothing Then data = New Byte() {}

            Dim index As Integer = 0
            Dim length As Integer


            ' An empty index range clears the slot. Without this, leftovers from an earlier,
            ' longer save would be appended on the next load.
            If index >= data.Length Then
                Me.Value1 = Nothing
            Else
                ' Each chunk holds at most MaximumValueLength bytes. With M as that limit, data of
                ' 2M+5 bytes splits into M, M and 5.
                length = Math.Min(data.Length - index, MaximumValueLength)
                Me.Value1 = Braretix.Shared.Tools.ArrayTools.GetRange(data, index, length)
                index += length
            End If

            If index >= data.Length Then
                Me.Value2 = Nothing
            Else
                length = Math.Min(data.Length - index, MaximumValueLength)
                Me.Value2 = Braretix.Shared.Tools.ArrayTools.GetRange(data, index, length)
                index += length
            End If


            ' The third slot takes whatever follows the first two chunks, again capped at
            ' MaximumValueLength.
            If index >= data.Length Then
                Me.Value3 = Nothing
            Else
                length = Math.Min(data.Length - index, MaximumValueLength)
                Me.Value3 = Braretix.Shared.Tools.ArrayTools.GetRange(data, index, length)
                index += length
            End If

        End Sub


#End Region

    End Class

End Namespace
