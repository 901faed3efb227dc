' Holds the address, port and credentials needed to reach a device over a bcp tunnel, set either
' property by property or all at once through the five-argument constructor; GetFormatedEndPoint
' joins Address and Port into one endpoint string.
Namespace BcpProtocol
    ''' <summary>
    ''' Represent all information needed to open a bcp tunnel with a device
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BcpTunnelEndPointInfo
        Private m_Address As String
        ''' <summary>
        ''' The port is kept as text, so nothing here checks that it is numeric or in range.
        ''' </summary>
        Private m_Port As String
        Private m_Username As String
        Private m_Password As String
        Private m_AuthenticationCode As String

        Public Property Address As String
            Get
                Return m_Address
            End Get
            Set(value As String)
                m_Address = value
            End Set
        End Property

        Public Property Port As String
            Get
                Return m_Port
            End Get
            Set(value As String)
                m_Port = value
            End Set
        End Property

        Public Property Username As String
            Get
                Return m_Username
            End Get
            Set(value As String)
                m_Username = value
            End Set
        End Property

        Public Property Password As String
            Get
                Return m_Password
            End Get
            Set(value As String)
                m_Password = value
            End Set
        End Property

        Public Property AuthenticationCode As String
            Get
                Return m_AuthenticationCode
            End Get
            Set(value As String)
                m_AuthenticationCode = value
            End Set
        End Property

        ''' <summary>
        ''' Leaves every field Nothing until the properties are set.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(address As String, port As String, username As String, password As String, authenticationCode As String)
            Me.m_Address = address
            Me.m_Port = port
            Me.m_Username = username
            Me.m_Password = password
            Me.m_AuthenticationCode = authenticationCode
        End Sub

        Public Function GetFormatedEndPoint() As String
            ' For example, Address "dev1" and Port "80" give "dev1:80". String.Format writes
            ' Nothing as empty text, so an object built with the empty constructor returns ":".
            Return String.Format("{0}:{1}", Address, Port)
        End Function
    End Class
End Namespace
