Option Explicit On
Option Strict On

Namespace Lon.Drf

    ''' <summary>
    ''' Used as a Collection of TypeFormatInfo
    ''' </summary>
    ''' <remarks></remarks>
    Public Class FormatCollection
        Inherits Generic.List(Of TypeFormatInfo)

#Region "Fields"

        Private m_FormatFile As FormatFile

#End Region

#Region "Properties"

        Public ReadOnly Property FormatFile() As FormatFile
            Get
                Return m_FormatFile
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal owner As FormatFile)
            m_FormatFile = owner
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Keeps the types whose root node size lies between minLength and maxLength inclusive, in
        ''' collection order. For example, 2 and 4 keep sizes 2, 3 and 4. A minLength above
        ''' maxLength gives an empty list.
        ''' </summary>
        Public Function GetTypes(ByVal minLength As Integer, ByVal maxLength As Integer) As Generic.List(Of TypeFormatInfo)
            Dim subList As New Generic.List(Of TypeFormatInfo)
            For Each tf As TypeFormatInfo In Me
                Dim length As Integer = tf.TypeRootNode.NodeInfo.Size
                If length >= minLength AndAlso length <= maxLength Then
                    subList.Add(tf)
                End If
            Next
            Return subList
        End Function

#End Region

    End Class
End Namespace
