Imports Braretix.Network.Data.Lon.AX.Protocol.v2
Imports Braretix.Network.Data.Lon.ComponentModel

Namespace Lon.AX

    ''' <summary>
    ''' The implementation of the <see cref="DatabaseFile" /> class for the AX family of devices.
    ''' </summary>
    ''' <seealso cref="Braretix.Network.Data.Lon.DatabaseFile" />
    Public Class AXDatabaseFile
        Inherits DatabaseFile

        ' Fields the members below read and write.
        Private m_Filename As String

        Public Overrides Property Name As String
            Get
                ' The name is the file name given at construction. Setting it makes no server
                ' call.
                Return Me.m_Filename
            End Get
            Set(value As String)
                Me.m_Filename = value
            End Set
        End Property

        Public Sub New(ByVal owner As IDatabaseFileContainer, ByVal filename As String)
            MyBase.New(owner)
            Me.m_Filename = filename
        End Sub


        ''' <summary>
        ''' Loading and saving go through the server communication layer, which requires
        ''' ObjectServer to be an AXObjectServer.
        ''' </summary>
        Protected Overrides Function InternalLoadFile() As Byte()
            Return DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.ReadDatabaseFile(Me)
        End Function

        Protected Overrides Sub InternalSaveFile(ByVal data() As Byte)
            DirectCast(Me.ObjectServer, AXObjectServer).CommunicationLayer.WriteDatabaseFile(Me, data)
        End Sub
    End Class

End Namespace
