Imports System.Text
Imports Braretix.Shared.Tools
Namespace Lexicon
    Public Class ProjectDG5ZipFileInfo
        Inherits FileInfo

        ''' <summary>
        ''' The doubled quotes yield backslash-escaped quotes, so the text is \"path\":\"/Data/, the
        ''' form a JSON fragment takes when it is stored inside another JSON string.
        ''' </summary>
        Public Const JSonDataPathHeader As String = "\""path\"":\""/Data/"
        Public Const JSonDataPathSeparator As String = "\"""

        Public Const JSonDataPointHeader As String = "\""type\"":\""point\"",\""point\"":\"""


        ''' <summary>
        ''' Guards Load so the archive is read into the lists at most once.
        ''' </summary>
        Dim m_Loaded As Boolean
        Private _DG5Files As List(Of FileInfo)
        Public ReadOnly Property DG5Files As List(Of FileInfo)
            Get
                Return _DG5Files
            End Get
        End Property
        Private _JSonFiles As List(Of FileInfo)
        Public ReadOnly Property JSonFiles As List(Of FileInfo)
            Get
                Return _JSonFiles
            End Get
        End Property
        Private _ZipEntries As List(Of IZipEntry)
        Public ReadOnly Property ZipEntries As List(Of IZipEntry)
            Get
                Return _ZipEntries
            End Get
        End Property
        Private _DG5ApplicableFileNumber As Integer
        Public Property DG5ApplicableFileNumber As Integer
            Get
                Return _DG5ApplicableFileNumber
            End Get
            Set(value As Integer)
                _DG5ApplicableFileNumber = value
            End Set
        End Property
        Private _JSonApplicableFileNumber As Integer
        Public Property JSonApplicableFileNumber As Integer
            Get
                Return _JSonApplicableFileNumber
            End Get
            Set(value As Integer)
                _JSonApplicableFileNumber = value
            End Set
        End Property

        Public ReadOnly Property Loaded As Boolean
            Get
                Return Me.m_Loaded
            End Get
        End Property

        Public Overrides ReadOnly Property FileType As String
            Get
                Return "DG5"
            End Get
        End Property
        ''' <summary>
        ''' Name becomes the path that Load opens and OutputFileName becomes the target of Save. The
        ''' three lists are created here so that Load can append to them.
        ''' </summary>
        Public Sub New(fileInfo As FileInfo)
            MyBase.New(fileInfo.Name)
            Me.OutputFileName = fileInfo.OutputFileName
            Me._DG5Files = New List(Of FileInfo)
            Me._JSonFiles = New List(Of FileInfo)
            Me._ZipEntries = New List(Of IZipEntry)
        End Sub
        Public Overrides Sub Load()
            ' Without this guard a second call would append every entry again, duplicating both
            ' the children and the kept entries.
            If Not Loaded Then
                OpenCompressedDG5File(Me)
                Me.m_Loaded = True
            End If
        End Sub
        Public Overrides Sub Save()
            Try
                ' The output folder is created when it is missing, and FileMode.Create truncates
                ' an existing archive.
                Dim Path = System.IO.Path.GetDirectoryName(OutputFileName)
                If Not System.IO.Directory.Exists(Path) Then System.IO.Directory.CreateDirectory(Path)
                Using stream = New System.IO.FileStream(OutputFileName, IO.FileMode.Create)
                    ZipCompressionTools.CompressStreams(Me.ZipEntries, stream)
                End Using
            Finally
                ' Entry streams are disposed even when compression throws, so the kept entries
                ' cannot be written a second time after Save.
                For Each zipEntry In ZipEntries
                    zipEntry.Stream.Dispose()
                Next
            End Try


        End Sub
        Private Sub OpenCompressedDG5File(result As ProjectDG5ZipFileInfo)
            Dim lZipEntries As List(Of IZipEntry) = Nothing
            Try
                Using stream = New System.IO.FileStream(Me.Name, IO.FileMode.Open, IO.FileAccess.Read)
                    lZipEntries = ZipCompressionTools.DecompressStreams(stream)
                    For Each zipEntry In lZipEntries
                        ' Extensions are compared in lower case, so entries named "a.DG5" and
                        ' "a.dg5" both become DG5 children.
                        Select Case FileInfo.GetExtension(zipEntry.Name).ToLower
                            Case "dg5"
                                result.DG5Files.Add(New ProjectDG5FileInfo(zipEntry.Name, System.Text.Encoding.UTF8.GetString(FileInfo.ReadStream(zipEntry.Stream))))
                            Case "json"
                                result.JSonFiles.Add(New ProjectJSonFileInfo(New ProjectJSonFileInfo(zipEntry.Name, System.Text.Encoding.UTF8.GetString(FileInfo.ReadStream(zipEntry.Stream)))))
                            Case Else
                                ' The stream is copied because every decompressed stream is
                                ' disposed in the Finally block below, and only the copy is still
                                ' open for Save.
                                result.ZipEntries.Add(New ZipEntry(zipEntry.Name, FileInfo.CopyStream(zipEntry.Stream)))
                        End Select
                    Next
                End Using
            Catch ex As Exception
                ' Any read or decompression failure is rethrown with the archive name in the
                ' message, and the original exception is kept as the inner exception.
                Throw New Exception(String.Format("The zip file '{0}' error: {1}", Me.Name, ex.Message), ex)
            Finally
                ' The list stays Nothing if opening or decompressing failed, and then there are no
                ' streams to release.
                If lZipEntries IsNot Nothing Then
                    For Each zipEntry In lZipEntries
                        zipEntry.Stream.Dispose()
                    Next
                End If
            End Try
        End Sub

        Public Overrides Function InError() As Boolean
            For Each dg5File In Me.DG5Files
                If dg5File.InError() Then Return True
            Next
            For Each jsonFile In Me.JSonFiles
                If jsonFile.InError() Then Return True
            Next
            ' A failing DG5 or JSON child puts the whole archive in error before this object's own
            ' Result flags are checked.
            Return (Me.Result And LexiconConversionStatus.Error) = LexiconConversionStatus.Error
        End Function
        Public Overrides Function HasChild() As Boolean
            Return True
        End Function
        Public Overrides Function GetChildren() As List(Of FileInfo)
            Dim result As New List(Of FileInfo)
            If Me.DG5Files.Count > 0 Then result.AddRange(Me.DG5Files)
            If Me.JSonFiles.Count > 0 Then result.AddRange(Me.JSonFiles)
            Return result
        End Function

        Public Overrides Function GetStatisticsInfos() As IEnumerable(Of LexiconConversionTaskInfo)
            ' The list starts from the task summaries already collected and then adds two totals.
            ' Example: 3 DG5 and 2 JSON files, 4 of which have infos, give a loaded total of 5 and
            ' four Step calls on the translated counter.
            Dim result As New List(Of LexiconConversionTaskInfo)(TaskSummaryInfos)
            result.Add(New LexiconConversionTaskInfo("", String.Format("Total loaded DG5 and JSon files: {0}", Me.DG5Files.Count + Me.JSonFiles.Count), LexiconConversionStatus.None))
            Dim TotalTranslatedDg5File = New LexiconConversionTaskStatisticInfo("Total translated DG5 and JSon files: {0}", {""}, 0, LexiconConversionStatus.None) With {.CustomNumberInterpret = "{0}"}

            For Each dg5file In Me.DG5Files
                If dg5file.Infos.Count > 0 Then TotalTranslatedDg5File.Step()
            Next
            For Each jsonFile In Me.JSonFiles
                If jsonFile.Infos.Count > 0 Then TotalTranslatedDg5File.Step()
            Next
            result.Add(TotalTranslatedDg5File)
            Return result
        End Function
    End Class

End Namespace
