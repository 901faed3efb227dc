' Holds one System.Net.WebRequest that is given at construction and exposed read-only. Nothing
' here creates, sends or changes the request.
Namespace Net

    Public Class WebRequestEventArgs

#Region " Statics, Consts and Members "
        Private m_Request As System.Net.WebRequest
#End Region

#Region " Constructors "
        Public Sub New(request As System.Net.WebRequest)
            MyBase.New()
            m_Request = request
        End Sub
#End Region

#Region " Public Properties "
        Public ReadOnly Property Request As System.Net.WebRequest
            Get
                Return m_Request
            End Get
        End Property
#End Region

    End Class

End Namespace
