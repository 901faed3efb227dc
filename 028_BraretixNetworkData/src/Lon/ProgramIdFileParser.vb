' Finds files under a folder whose embedded program ID matches a regular expression.
' GetMatchingFiles lists files by SearchPattern and SearchOption, then calls the shared
' GetProgramIdFromFile on each one. That method reads a fixed location chosen by extension (.APB
' binary, .NXE and .XIF text) and wraps the result in a ProgramIdInfo. Errors in either method are
' logged and rethrown, so one unreadable file aborts the whole search.
Imports System.IO
Imports Braretix.Shared.Runtime
Imports System.Text.RegularExpressions
Imports System.Text

Namespace Lon

Public Class ProgramIdFileParser

    Private m_BaseFolderPath As String
    Private m_ProgramIdPattern As String
    Private m_SearchPattern As String
    Private m_SearchOption As System.IO.SearchOption

    Public Property BaseFolderPath() As String
        Get
            Return m_BaseFolderPath
        End Get
        Set(ByVal value As String)
            m_BaseFolderPath = value
        End Set
    End Property

    Public Property ProgramIdPattern() As String
        Get
            Return m_ProgramIdPattern
        End Get
        Set(ByVal value As String)
            m_ProgramIdPattern = value
        End Set
    End Property

    Public Property SearchPattern() As String
        Get
            Return m_SearchPattern
        End Get
        Set(ByVal value As String)
            m_SearchPattern = value
            ' Null or empty falls back to "*.*", and the constructor assigns through this setter,
            ' so the fallback applies there too.
            If String.IsNullOrEmpty(m_SearchPattern) Then
                m_SearchPattern = "*.*"
            End If
        End Set
    End Property

    Public Property SearchOption() As System.IO.SearchOption
        Get
            Return m_SearchOption
        End Get
        Set(ByVal value As System.IO.SearchOption)
            m_SearchOption = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field unset: SearchPattern stays Nothing until its setter runs, and
    ''' SearchOption defaults to TopDirectoryOnly.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal baseFolderPath As String, _
                    ByVal programIdPattern As String, _
                    ByVal searchPattern As String, _
                    ByVal searchOption As System.IO.SearchOption)

        Me.BaseFolderPath = baseFolderPath
        Me.ProgramIdPattern = programIdPattern
        Me.SearchPattern = searchPattern
        Me.SearchOption = searchOption

    End Sub

    ''' <summary>
    ''' Returns a list of the files whose programId match the defined pattern.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMatchingFiles() As List(Of String)
        'Check folder existence
        If Directory.Exists(m_BaseFolderPath) = False Then
            Throw New DirectoryNotFoundException("The specified folder does not exists")
        End If
        If String.IsNullOrEmpty(m_ProgramIdPattern) Then
            Throw New ArgumentException("The ProgramId pattern cannot be null or empty")
        End If
        Try
            Dim filesColl As String() = Directory.GetFiles(m_BaseFolderPath, m_SearchPattern, m_SearchOption)
            Dim resultList As New List(Of String)

            For Each file As String In filesColl
                ' Regex.Match is unanchored, so a pattern such as "^9" is needed to test a prefix.
                ' Files with other extensions are tested against the ProgramId of
                ' ProgramIdInfo.Empty.
                If Regex.Match(GetProgramIdFromFile(file).ProgramId, m_ProgramIdPattern).Success = True Then
                    resultList.Add(file)
                End If
            Next
            Return resultList
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            ' A failure inside GetProgramIdFromFile is logged there and again here before reaching
            ' the caller.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the programId stored in the given file.
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetProgramIdFromFile(ByVal filePath As String) As ProgramIdInfo
        'Check file existence
        If File.Exists(filePath) = False Then
            Throw New FileNotFoundException("The specified file does not exists", filePath)
        End If

        ' Upper-casing makes the extension test case-insensitive, so .apb and .APB are read alike.
        Dim extension As String = Path.GetExtension(filePath).ToUpper
        Dim programId As String = String.Empty
        Dim texteStream As StreamReader = Nothing
        Dim binaryStream As BinaryReader = Nothing

        Try
            If extension = ".APB" Then
                'The programId is stored in HEX format after the 17 first bytes of the file
                binaryStream = New BinaryReader(New FileStream(filePath, FileMode.Open, FileAccess.Read))
                binaryStream.ReadBytes(17)
                ' Each of the 8 bytes becomes two upper-case hex digits, so bytes 0x1A and 0x05
                ' give "1A05" and a full read gives 16 characters. A shorter file yields fewer
                ' bytes and a shorter string.
                Dim strProgId() As Byte = binaryStream.ReadBytes(8)
                For Each currentByte As Byte In strProgId
                    programId &= String.Format("{0:X2}", currentByte)
                Next
            ElseIf extension = ".NXE" Then
                'The programId is stored in ASCII format on the second line of the file
                texteStream = New StreamReader(filePath)
                'The first line is skipped
                texteStream.ReadLine()
                ' Takes characters 10 to 25 of the second line. A missing line, or one shorter
                ' than 25 characters, throws and is logged below.
                programId = texteStream.ReadLine.Substring(9, 16)
            ElseIf extension = ".XIF" Then
                'The programId is stored in HEX format on the 5th line of the file
                texteStream = New StreamReader(filePath)
                texteStream.ReadLine()
                texteStream.ReadLine()
                texteStream.ReadLine()
                texteStream.ReadLine()
                ' The whole fifth line is used; a missing line yields Nothing, which falls back
                ' below.
                programId = texteStream.ReadLine()
            End If

            ' Covers unsupported extensions as well as empty reads, so they yield the Empty
            ' program ID instead of a constructor error.
            If String.IsNullOrEmpty(programId) Then
                programId = ProgramIdInfo.Empty.ProgramId
            End If
            ' The ProgramIdInfo constructor normalises the string and throws when the result is
            ' not 16 characters long.
            Return New ProgramIdInfo(programId)
        Catch ex As Exception
            ErrorManager.LogErrorBackgroundOnly(ex)
            Throw
        Finally
            If Not (texteStream Is Nothing) Then
                texteStream.Close()
                texteStream.Dispose()
            End If
            ' Closing the BinaryReader also closes the FileStream it wraps.
            If Not (binaryStream Is Nothing) Then
                binaryStream.Close()
            End If
        End Try
    End Function
End Class

End Namespace
