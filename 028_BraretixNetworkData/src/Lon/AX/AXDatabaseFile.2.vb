' Gives a named file on an A-X server its load and save steps, which pass this file object to the
' owning server's communication layer to read or write its bytes; the name lives only in this
' object and can be changed after creation.
Namespace Lon.AX
    ''' <summary>
    ''' Represents a file hold by an A-X device.
    ''' </summary>
    Public Class AXDatabaseFile
        Inherits DatabaseFile

#Region "Members"
        Private m_Filename As String
#End Region

#Region "Properties"
        Public Overrides Property Name As String
            Get
                Return m_Filename
            End Get
            Set(value As String)
                m_Filename = value
            End Set
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' The owner goes to the base class, and the file name is kept locally so the communication
        ''' layer can read it through Name.
        ''' </summary>
        Public Sub New(owner As IDatabaseFileContainer, filename As String)
            MyBase.New(owner)

            m_Filename = filename
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' ObjectServer must be an AXObjectServer, or the cast throws before any read is attempted.
        ''' </summary>
        Protected Overloads Overrides Function InternalLoadFile() As Byte()
            Return DirectCast(ObjectServer, AXObjectServer).CommunicationLayer.ReadDatabaseFile(Me)
        End Function

        Protected Overrides Sub InternalSaveFile(data As Byte())
            DirectCast(ObjectServer, AXObjectServer).CommunicationLayer.WriteDatabaseFile(Me, data)
        End Sub
#End Region

    End Class
End Namespace
