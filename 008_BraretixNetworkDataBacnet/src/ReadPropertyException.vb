' Exception thrown by ReadPropertyHelper.AnalyzeResults, carrying every per-property result so
' callers can still see the values that succeeded next to the Error entries.
Imports System.Collections.Generic
Imports Braretix.Network.Data.Common.BacnetProtocol

Public Class ReadPropertyException
    Inherits Exception

    Private m_ReadResults As Dictionary(Of ObjectPropertyReference, Object)
    Public ReadOnly Property ReadResults() As Dictionary(Of ObjectPropertyReference, Object)
        Get
            Return Me.m_ReadResults
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(message As [String])
        MyBase.New(message)
    End Sub

    Public Sub New(message As [String], inner As Exception)
        MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Only this constructor fills ReadResults; the other constructors leave it Nothing.
    ''' </summary>
    Public Sub New(message As [String], inner As Exception, readResults As Dictionary(Of ObjectPropertyReference, Object))
        MyBase.New(message, inner)
        Me.m_ReadResults = readResults
    End Sub
End Class
