' Holds the wizard's state: a translate-mode flag, a keyed set of project files, the chosen
' lexicon spreadsheet and the output folder. Which conversion tasks to run and whether the inputs
' are valid are worked out again on each call from the current file set and flag, not cached.
' Callers can therefore add or remove files and query again. The output folder is kept in
' My.Settings, where an empty value means the default folder under My Documents.
Imports Braretix.Gpl.Conversion.Lexicon

Public Class WizardData

    ''' <summary>
    ''' Lowest column index accepted for the lexicon spreadsheet in translate mode, checked by
    ''' IsLexiconFileInfoValid.
    ''' </summary>
    Public Const StartExcelColumnNumber As Integer = 2

    Private m_LexiconManager As LexiconManager

    Public Property LexiconManager As LexiconManager
        Get
            Return Me.m_LexiconManager
        End Get
        Set(value As LexiconManager)
            Me.m_LexiconManager = value
        End Set
    End Property

    Public Property SelectionClosed As Boolean

    Public Property IsTranslateProject As Boolean

    Public Property LexiconFileInfo As LexiconExcelFileInfo

    ''' <summary>
    ''' Keyed by a string the caller chooses, and RemoveFiles removes entries by these keys. The
    ''' read-only property hands out this same instance, so callers add to it directly.
    ''' </summary>
    Private _ProjectFileInfos As New Dictionary(Of String, FileInfo)()

    Public ReadOnly Property ProjectFileInfos As Dictionary(Of String, FileInfo)
        Get
            Return _ProjectFileInfos
        End Get
    End Property

    Public Function CreateGfxFile() As Boolean
        Return (Me.GetConversionTasks() And LexiconConversionTasks.Gfx) = LexiconConversionTasks.Gfx
    End Function

    Public Function CreateDG5Files() As Boolean
        Return (Me.GetConversionTasks() And LexiconConversionTasks.DG5Text) = LexiconConversionTasks.DG5Text
    End Function

    Public Function IsCreateExcelFile() As Boolean
        Return (Me.GetConversionTasks() And LexiconConversionTasks.Excel) = LexiconConversionTasks.Excel
    End Function

    Public Function GetConversionTasks() As LexiconConversionTasks
        ' The flags are combined with Or, so several files with one extension set their flag only
        ' once. In translate mode with no matching files the result stays None. Outside translate
        ' mode the files are ignored and only Excel is set.
        Dim tasks As LexiconConversionTasks = LexiconConversionTasks.None

        If Me.IsTranslateProject Then
            For Each file As FileInfo In Me.ProjectFileInfos.Values
                Select Case file.Extension
                    Case "gfx"
                        tasks = tasks Or LexiconConversionTasks.Gfx
                    Case "json", "zip", "dg5"
                        tasks = tasks Or LexiconConversionTasks.DG5Text
                    Case "sptx"
                        tasks = tasks Or LexiconConversionTasks.Sptx
                End Select
            Next
        Else
            tasks = tasks Or LexiconConversionTasks.Excel
        End If

        Return tasks
    End Function

    Public Function GetGfxProjectFileInfo() As FileInfo
        ' Returns the first gfx entry in the dictionary's enumeration order, or Nothing if there
        ' is none.
        For Each file As FileInfo In Me.ProjectFileInfos.Values
            Select Case file.Extension
                Case "gfx"
                    Return file
            End Select
        Next

        Return Nothing
    End Function

    Public Function IsLexiconFileInfoValid() As Boolean
        If Me.LexiconFileInfo Is Nothing OrElse String.IsNullOrEmpty(Me.LexiconFileInfo.Name) Then
            Return False
        End If

        If Me.IsTranslateProject Then
            ' The file must exist on disk and the column must be at least 2: index 1 fails and
            ' index 2 passes. Outside translate mode a non-empty name is enough.
            Return IO.File.Exists(Me.LexiconFileInfo.Name) AndAlso Me.LexiconFileInfo.ExcelColumnIndex >= StartExcelColumnNumber
        Else
            Return True
        End If

    End Function

    Public Function IsGfxProjectFileInfoValid() As Boolean
        For Each file As FileInfo In Me.ProjectFileInfos.Values
            Select Case file.Extension
                Case "gfx"
                    Return True
            End Select
        Next

        Return False
    End Function

    Public Function IsDG5ProjectFileInfoValid() As Boolean
        For Each file As FileInfo In Me.ProjectFileInfos.Values
            Select Case file.Extension
                Case "json", "zip", "dg5"
                    Return True
            End Select
        Next

        Return False
    End Function

    Public Sub RemoveFiles(extension As String)
        ' Keys are gathered first because removing from a Dictionary while enumerating it throws
        ' InvalidOperationException.
        Dim removedfiles As New List(Of String)

        For Each kvp As KeyValuePair(Of String, FileInfo) In Me.ProjectFileInfos
            If kvp.Value.Extension = extension Then
                removedfiles.Add(kvp.Key)
            End If
        Next

        For Each filename As String In removedfiles
            Me.ProjectFileInfos.Remove(filename)
        Next

    End Sub

    Public Function GetOutputFolder() As String
        ' An empty setting stands for the default folder, so the result is never empty.
        If String.IsNullOrEmpty(My.Settings.OutputFolder) Then
            Return IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Braretix Controls\Lexicons")
        Else
            Return My.Settings.OutputFolder
        End If
    End Function

    Public Sub SetOutputFolder(value As String)
        Dim defaultFolder As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "Braretix Controls\Lexicons")

        ' A value equal to the default path, compared ignoring case, is stored as empty. For
        ' example, passing the default path in upper case stores empty, so the saved setting keeps
        ' following the default.
        If String.IsNullOrEmpty(value) OrElse String.Equals(defaultFolder, value, StringComparison.InvariantCultureIgnoreCase) Then
            My.Settings.OutputFolder = String.Empty
            Return
        End If

        My.Settings.OutputFolder = value
    End Sub

    Public Sub ClearData()
        ' Only the files and the lexicon choice are reset. IsTranslateProject, SelectionClosed and
        ' LexiconManager keep their values.
        Me.ProjectFileInfos.Clear()
        Me.LexiconFileInfo = Nothing
    End Sub


End Class
