Imports System.IO
Imports Braretix.Shared.Tools

Namespace Lon.Drf
    ''' <summary>
    ''' Represents a resource file held by a <see cref="DrfCatalog"/>.
    ''' </summary>
    Public MustInherit Class DrfFile
        Implements IDrfSetElement

#Region " Private members "

        ''' <summary>
        ''' The path of the file.
        ''' </summary>
        Private m_FilePath As String

        ''' <summary>
        ''' The scope of the file.
        ''' </summary>
        Private m_Scope As FileScope

        ''' <summary>
        ''' The program id of the file.
        ''' </summary>
        Private m_ProgramId As ProgramIdInfo

        ''' <summary>
        ''' The catalog owning the file.
        ''' </summary>
        Private m_Catalog As DrfCatalog

        ''' <summary>
        ''' The cached checksum of the file.
        ''' </summary>
        Private m_Crc32 As Byte()

#End Region

#Region " Properties "

        Public ReadOnly Property FilePath() As String
            Get
                Return m_FilePath
            End Get
        End Property

        Public ReadOnly Property Scope() As FileScope
            Get
                Return m_Scope
            End Get
        End Property

        Public ReadOnly Property ProgramId() As ProgramIdInfo
            Get
                Return m_ProgramId
            End Get
        End Property

        Public Overridable ReadOnly Property Name() As String
            Get
                Return ToString()
            End Get
        End Property

        Friend ReadOnly Property Catalog() As DrfCatalog
            Get
                Return m_Catalog
            End Get
        End Property

        ''' <summary>
        ''' Gets the checksum of the file.
        ''' </summary>
        ''' <remarks>Computed on first access, then cached.</remarks>
        Public ReadOnly Property Crc32() As Byte()
            Get
                ' The checksum is always computed little-endian and cached for the life of the
                ' instance. Later changes to the file on disk are not seen, and ComputeCrc32 calls
                ' with another byte order do not touch the cache.
                If m_Crc32 Is Nothing Then
                    m_Crc32 = ComputeCrc32(Braretix.Shared.Tools.Endianness.LittleEndian)
                End If
                Return m_Crc32
            End Get
        End Property

#End Region

#Region " Ctor "

        ''' <summary>
        ''' The constructor is Friend, so files are only created inside this assembly, each bound to
        ''' the catalog that owns it.
        ''' </summary>
        Friend Sub New(ByVal filePath As String, ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal owner As DrfCatalog)
            m_FilePath = filePath
            m_Scope = fileScope
            m_ProgramId = programId
            m_Catalog = owner
        End Sub

#End Region

#Region " Methods "

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is DrfFile Then
                ' Identity is the path, compared ignoring case; scope, program id and catalog do
                ' not count.
                Return String.Equals(FilePath, CType(obj, DrfFile).FilePath, StringComparison.InvariantCultureIgnoreCase)
            End If
            ' Anything that is not a DrfFile falls back to reference equality, so Nothing returns
            ' False.
            Return MyBase.Equals(obj)
        End Function

        Public Overrides Function ToString() As String
            Return FilePath
        End Function

        ''' <summary>
        ''' Resolves the <see cref="FileType"/> matching the file class <typeparamref name="T"/>.
        ''' </summary>
        ''' <typeparam name="T">The type of file.</typeparam>
        ''' <returns>The matching <see cref="FileType"/>, or <see cref="FileType.WildCard"/> if none matches.</returns>
        Public Shared Function ResolveFileType(Of T As DrfFile)() As FileType
            Dim result As FileType = FileType.WildCard
            Dim fileClass As System.Type = GetType(T)

            ' Exact types are compared, so a subclass of one of these classes resolves to
            ' WildCard.
            If fileClass Is GetType(FormatFile) Then
                result = FileType.Format
            ElseIf fileClass Is GetType(LanguageFile) Then
                result = FileType.LanguageResource
            ElseIf fileClass Is GetType(ProfileFile) Then
                result = FileType.FunctionalProfile
            ElseIf fileClass Is GetType(TypeFile) Then
                result = FileType.Type
            End If

            Return result
        End Function

        ''' <summary>
        ''' Computes the checksum of the file content.
        ''' </summary>
        ''' <param name="endianness">The byte order of the result.</param>
        ''' <returns>The checksum bytes.</returns>
        Public Function ComputeCrc32(Optional ByVal endianness As Endianness = Braretix.Shared.Tools.Endianness.LittleEndian) As Byte()
            Dim crc As New Braretix.Shared.Encryption.CRC32()
            ' Each call reads the whole file into memory. IO errors from a missing or locked file
            ' propagate to the caller.
            Dim content As Byte() = File.ReadAllBytes(m_FilePath)
            crc.OutputEndianness = endianness
            Return crc.ComputeHash(content, 0, content.Count())
        End Function

#End Region

    End Class
End Namespace
