' Stores a database file as a byte array spread over the three values of one LNS extension, with
' the extension key serving as the file name. Loading joins the three values in order, and saving
' splits the data into up to three chunks of at most MaximumValueLength bytes. A value that LNS
' reports as never set reads back as an empty array, so a file saved with fewer chunks still
' loads.
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools
Imports Echelon.LNS.Interop
Imports System.Runtime.InteropServices
Imports System

Namespace Lon.Lns
    Public Class LnsDatabaseFile
        Inherits DatabaseFile

        ' A file is kept in the three values of one LNS extension; the object server allows
        ' 195000 bytes, so each value holds at most a third of it.
        Private Const MaximumValueLength As Integer = 65000
        ' HRESULT of the LNS error raised when an extension value was never set.
        Private Const ErrorCodeValueNotInitialized As Integer = &H80040000 Or 4018

#Region " Properties "

        ''' <summary>
        ''' The file name is the extension's key, read and written live.
        ''' </summary>
        Public Overrides Property Name() As String
            Get
                Try
                    Name = m_LnsExtension.Key
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal value As String)
                Try
                    m_LnsExtension.Key = value
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Contains an array of bytes of non specified length.
        ''' </summary>
        Public Property Value1() As Byte()
            Get
                ' Only the not-initialized HRESULT becomes an empty array; any other COM error is
                ' logged and rethrown. Value2 and Value3 follow the same rule.
                Try
                    Return CType(m_LnsExtension.Value1, Byte())
                Catch lnsInteropError As COMException
                    If lnsInteropError.ErrorCode = ErrorCodeValueNotInitialized Then
                        Return New Byte() {}
                    End If
                    ErrorManager.LogErrorBackgroundOnly(lnsInteropError)
                    Throw
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal aValue As Byte())
                Try
                    ' The array is handed to the interop object as is; Nothing is passed through
                    ' when InternalSaveFile clears an unused value.
                    m_LnsExtension.Value1 = aValue
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Contains an array of bytes of non specified length.
        ''' </summary>
        Public Property Value2() As Byte()
            Get
                Try
                    Return CType(m_LnsExtension.Value2, Byte())
                Catch lnsInteropError As COMException
                    If lnsInteropError.ErrorCode = ErrorCodeValueNotInitialized Then
                        Return New Byte() {}
                    End If
                    ErrorManager.LogErrorBackgroundOnly(lnsInteropError)
                    Throw
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal aValue As Byte())
                Try
                    m_LnsExtension.Value2 = aValue
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Contains an array of bytes of non specified length.
        ''' </summary>
        Public Property Value3() As Byte()
            Get
                Try
                    Return CType(m_LnsExtension.Value3, Byte())
                Catch lnsInteropError As COMException
                    If lnsInteropError.ErrorCode = ErrorCodeValueNotInitialized Then
                        Return New Byte() {}
                    End If
                    ErrorManager.LogErrorBackgroundOnly(lnsInteropError)
                    Throw
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Get
            Set(ByVal aValue As Byte())
                Try
                    m_LnsExtension.Value3 = aValue
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex)
                    Throw
                End Try
            End Set
        End Property

#End Region

#Region " Fields "

        ''' <summary>
        ''' The lon extension which holds the value (the load image).
        ''' </summary>
        Private m_LnsExtension As LcaExtension

#End Region

        ''' <summary>
        ''' The file wraps the given extension, and every read and write goes through it.
        ''' </summary>
        Public Sub New(ByVal owner As IDatabaseFileContainer, ByVal lnsExtension As LcaExtension)
            MyBase.New(owner)
            m_LnsExtension = lnsExtension
        End Sub

        ''' <summary>
        ''' Concatenates Value1, Value2 and Value3 in that order; for example lengths 65000, 65000
        ''' and 100 give 130100 bytes with Value3 starting at 130000.
        ''' </summary>
        Protected Overrides Function InternalLoadFile() As Byte()
            ' An upper bound of -1 makes an empty array, so with all three values empty the result
            ' is empty rather than Nothing.
            Dim result(-1) As Byte

            Dim value() As Byte = Value1
            If value IsNot Nothing Then
                ' Grows the buffer by the chunk length and copies the chunk into the new tail.
                ReDim Preserve result(result.Length + value.Length - 1)
                Array.Copy(value, 0, result, result.Length - value.Length, value.Length)
            End If

            value = Value2
            If value IsNot Nothing Then
                ReDim Preserve result(result.Length + value.Length - 1)
                Array.Copy(value, 0, result, result.Length - value.Length, value.Length)
            End If

            value = Value3
            If value IsNot Nothing Then
                ReDim Preserve result(result.Length + value.Length - 1)
                Array.Copy(value, 0, result, result.Length - value.Length, value.Length)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Splits data into consecutive chunks, each capped at MaximumValueLength, and writes them
        ''' to Value1, Value2 and Value3.
        ''' </summary>
        Protected Overrides Sub InternalSaveFile(ByVal data() As Byte)
            ' Nothing is treated as an empty file, which clears all three values.
            If data Is Nothing Then
                data = New Byte() {}
            End If
            Dim currentIndex As Integer = 0
            'take first value
            If currentIndex >= data.Length Then
                ' A value with no remaining data is set to Nothing, so chunks from an earlier,
                ' longer file do not stay behind.
                Value1 = Nothing
            Else
                ' For 70000 bytes, Value1 gets 65000, Value2 gets the remaining 5000 and Value3 is
                ' cleared.
                Dim valueLength As Integer = Math.Min(data.Length - currentIndex, MaximumValueLength)
                Value1 = ArrayTools.GetRange(data, currentIndex, valueLength)
                currentIndex += valueLength
            End If
            ' take Value2
            If currentIndex >= data.Length Then
                Value2 = Nothing
            Else
                Dim valueLength As Integer = Math.Min(data.Length - currentIndex, MaximumValueLength)
                Value2 = ArrayTools.GetRange(data, currentIndex, valueLength)
                currentIndex += valueLength
            End If
            'take value3
            If currentIndex >= data.Length Then
                Value3 = Nothing
            Else
                Dim valueLength As Integer = Math.Min(data.Length - currentIndex, MaximumValueLength)
                Value3 = ArrayTools.GetRange(data, currentIndex, valueLength)
                currentIndex += valueLength
            End If
        End Sub

    End Class
End Namespace
