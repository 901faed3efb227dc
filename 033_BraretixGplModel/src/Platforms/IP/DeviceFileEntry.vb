' Carries one device file's path, stream and update-file flag, plus an optional configurable
' resource, exposing them read-only through IDeviceFileEntry, and turns the stream into a byte
' array on request.
Imports System.IO
Imports Braretix.Gpl.Model.IO.Common

Namespace Platforms.IP
Public Class DeviceFileEntry
    Implements IDeviceFileEntry

#Region "Fields"
    ''' <summary>
    ''' Stays Nothing unless the four-argument constructor is used.
    ''' </summary>
    Dim m_Resource As Configuration.AdvancedConfigurableResource
    Dim m_FilePath As String
    Dim m_Stream As Stream
    Dim m_UseUpdateFile As Boolean
#End Region

#Region "Properties"

    Public ReadOnly Property Resource As Configuration.AdvancedConfigurableResource Implements IDeviceFileEntry.Resource
        Get
            Return m_Resource
        End Get
    End Property

    Public ReadOnly Property FilePath As String Implements IDeviceFileEntry.FilePath
        Get
            Return m_FilePath
        End Get
    End Property

    Public ReadOnly Property Stream As Stream Implements IDeviceFileEntry.Stream
        Get
            Return m_Stream
        End Get
    End Property

    Public ReadOnly Property UseUpdateFile As Boolean Implements IDeviceFileEntry.UseUpdateFile
        Get
            Return m_UseUpdateFile
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' UseUpdateFile defaults to False and Resource is left Nothing.
    ''' </summary>
    Sub New(ByVal filePath As String, ByVal stream As Stream)
        m_FilePath = filePath
        m_Stream = stream
        m_UseUpdateFile = False
    End Sub

    Sub New(ByVal filePath As String, ByVal stream As Stream, ByVal useUpdateFile As Boolean)
        m_FilePath = filePath
        m_Stream = stream
        m_UseUpdateFile = useUpdateFile
    End Sub

    Sub New(ByVal filePath As String, ByVal stream As Stream, ByVal useUpdateFile As Boolean, ByVal resource As Configuration.AdvancedConfigurableResource)
        m_FilePath = filePath
        m_Stream = stream
        m_UseUpdateFile = useUpdateFile
        m_Resource = resource
    End Sub

#End Region

    Public Function GetData() As Byte() Implements IDeviceFileEntry.GetData
        ' A MemoryStream's ToArray returns its whole contents regardless of the current position.
        If TypeOf Me.Stream Is MemoryStream Then
            Return CType(Me.Stream, MemoryStream).ToArray()
        Else
            Using memoryStream As New MemoryStream()
                ' CopyTo reads from the stream's current position to its end, so a partly read
                ' stream yields only the remainder; the source stream is neither rewound nor
                ' disposed here.
                Me.Stream.CopyTo(memoryStream)

                Return memoryStream.ToArray()
            End Using
        End If
    End Function

End Class
End Namespace
