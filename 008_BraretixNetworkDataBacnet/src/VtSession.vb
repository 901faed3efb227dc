' Describes one VT session by its local and remote session IDs and the remote address, as a
' sequence. The fields carry AsnMemberOrder positions 0 to 2 instead of context tags, and none is
' marked optional. Each public property only forwards to the Value of its wrapper.
Imports Braretix.Network.Data.Bacnet.Asn

<AsnSequence()>
Public Class VTSession
    Inherits BacnetObject

#Region "Internal Properties"

    ''' <summary>
    ''' The session IDs are Byte wrappers, so each holds a value from 0 to 255.
    ''' </summary>
    <AsnMemberOrder(0)>
    Private m_LocalVtSessionID As New GenericBacnetProperty(Of Byte)(Me, "m_LocalVtSessionID")

    <AsnMemberOrder(1)>
    Private m_RemoteVtSessionID As New GenericBacnetProperty(Of Byte)(Me, "m_RemoteVtSessionID")

    <AsnMemberOrder(2)>
    Private m_RemoteVtAddress As New GenericBacnetProperty(Of Address)(Me, "m_RemoteVtAddress")

#End Region

#Region "Public Properties"

    Public Property LocalVtSessionID As Byte
        Get
            Return Me.m_LocalVtSessionID.Value
        End Get
        Set(ByVal value As Byte)
            Me.m_LocalVtSessionID.Value = value
        End Set
    End Property

    Public Property RemoteVtSessionID As Byte
        Get
            Return Me.m_RemoteVtSessionID.Value
        End Get
        Set(ByVal value As Byte)
            Me.m_RemoteVtSessionID.Value = value
        End Set
    End Property

    Public Property RemoteVtAddress As Address
        Get
            Return Me.m_RemoteVtAddress.Value
        End Get
        Set(ByVal value As Address)
            Me.m_RemoteVtAddress.Value = value
        End Set
    End Property

#End Region

End Class
