' Event arguments for a received private-transfer message, holding a network number, a MAC
' address, a service number and the raw private data bytes.
Imports Braretix.Network.Data.Common.BacnetProtocol
Imports Braretix.Network.Data.Common.BacnetProtocol.v1.Application
Public Class PrivateTransferMessageReceivedEventArgs
    Inherits EventArgs

    Private m_NetworkNumber As Integer
    Private m_MacAddress As Byte()
    Private m_ServiceNumber As Integer
    Private m_PrivateData As Byte()

    ''' <summary>
    ''' The network number and MAC address have Friend setters, so only code in this assembly can
    ''' fill them, while ServiceNumber and PrivateData are publicly settable.
    ''' </summary>
    Public Property NetworkNumber As Integer
        Get
            Return m_NetworkNumber
        End Get
        Friend Set(value As Integer)
            m_NetworkNumber = value
        End Set
    End Property

    Public Property MacAddress As Byte()
        Get
            Return m_MacAddress
        End Get
        Friend Set(value As Byte())
            m_MacAddress = value
        End Set
    End Property

    Public Property ServiceNumber As Integer
        Get
            Return m_ServiceNumber
        End Get
        Set(value As Integer)
            m_ServiceNumber = value
        End Set
    End Property

    Public Property PrivateData As Byte()
        Get
            Return m_PrivateData
        End Get
        Set(value As Byte())
            m_PrivateData = value
        End Set
    End Property

End Class
