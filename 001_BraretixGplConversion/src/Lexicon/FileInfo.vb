' Provides the concrete file kinds the conversion works on, each overriding Load and Save of the
' shared FileInfo base. LexiconExcelFileInfo loads a key/value lexicon from one Excel column
' through ExcelHelper, indexes resource-name keys after loading and reports counts per key prefix
' as statistics. SnippetFileInfo opens a code snippet through the code-library stream manager and
' exposes its resources, shapes and enumerations as lists built on first access, so Load must have
' run before they are read. ProjectDG5FileInfo and its subclass ProjectJSonFileInfo keep the whole
' file as text in Value. Each Save creates the output directory when it is missing before writing.
Imports System.IO

Namespace Lexicon
    Public Class LexiconExcelFileInfo

        Inherits FileInfo

        Private m_Lexicon As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Public ReadOnly Property Lexicon As Dictionary(Of String, String)
            Get
                Return m_Lexicon
            End Get
        End Property

        ''' <summary>
        ''' Defaults to zero-based column 2, which is column C.
        ''' </summary>
        Private m_ExcelColumnIndex As Integer = 2
        ''' <summary>
        ''' Maps a resource name to the full lexicon key it came from; LoadRegisteredResourceNames
        ''' fills it after each Load.
        ''' </summary>
        Public ReadOnly Property ResourceKeys As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Public Overrides ReadOnly Property FileType As String
            Get
                Return "Lexicon Excel"
            End Get
        End Property

        Public ReadOnly Property StatisticInfos As Dictionary(Of String, LexiconConversionTaskStatisticInfo) = New Dictionary(Of String, LexiconConversionTaskStatisticInfo)

        Public Property ExcelColumnIndex As Integer
            Get
                Return m_ExcelColumnIndex
            End Get
            Set(value As Integer)
                m_ExcelColumnIndex = value
            End Set
        End Property

        Public Sub New(fileName As String, columnIndex As Integer)
            MyBase.New(fileName, "")
            ' The output path is the input path, so Save writes back over the loaded workbook.
            Me.OutputFileName = fileName
            DisableGlobalProcessingInCaseError = True
            Me.ExcelColumnIndex = columnIndex
        End Sub

        ''' <summary>
        ''' The pattern splits on '.' into three parts: "Resource", a middle part and "Name". A key
        ''' matches only when it also splits into three parts with the same first and last parts, so
        ''' a resource name that contains a dot is skipped. For example,
        ''' Resource.Images["Logo"].Name maps "Logo" to that key.
        ''' </summary>
        Private Sub LoadRegisteredResourceNames()
            Dim expectedSplit As String() = "Resource.{0}[""{1}""].Name".Split(CType(".", Char))

            For Each KeyString In Lexicon.Keys
                Dim aSplit As String() = KeyString.Split(CType(".", Char))

                If aSplit.Length = expectedSplit.Length AndAlso
                   aSplit(0) = expectedSplit(0) AndAlso
                   aSplit(aSplit.Length - 1) = expectedSplit(aSplit.Length - 1) Then

                Else
                    Continue For
                End If
                ' To get the resource name, then get the supposed key value between the double quotes.
                Dim top As Integer = KeyString.IndexOf("""") + 1
                Dim bottom As Integer = KeyString.LastIndexOf("""")
                ResourceKeys(KeyString.Substring(top, bottom - top)) = KeyString
            Next
        End Sub

        Public Overrides Sub Save()
            If Lexicon Is Nothing OrElse Lexicon.Count = 0 Then Throw New Exception("Data is empty.")

            ExcelHelper.SaveExcelFile(Me, Me.Lexicon)
        End Sub

        Public Overrides Sub Load()
            ' Fills the existing dictionary in place; ExcelHelper throws when the chosen column
            ' holds no data.
            ExcelHelper.LoadExcelFile(Me, Me.Lexicon, m_ExcelColumnIndex)
            If m_Lexicon.Count = 0 Then
                Throw New Exception("The file is not a valid lexicon Excel file or no valid data found.")
            End If
            LoadRegisteredResourceNames()
        End Sub

        Public Overrides Function GetStatisticsInfos() As IEnumerable(Of LexiconConversionTaskInfo)
            Dim infos = New Dictionary(Of String, LexiconConversionTaskInfo)

            ' args(0) is overwritten with each key's category before use. args(1) reads "created"
            ' when an output file name is set and "loaded" otherwise. args(2) keeps a "{0}"
            ' placeholder for the count.
            Dim args(2) As String : args(0) = "" : args(1) = If(String.IsNullOrEmpty(OutputFileName), "loaded", "created") : args(2) = "{0}"

            Dim taskKey = "Total lexicons type '{0}' {1}: {2}"
            Dim totalInfo = New LexiconConversionTaskStatisticInfo("Total lexicons {1}: {2}", args, 2, LexiconConversionStatus.None) With {.CustomNumberInterpret = "{0}"}
            Dim totalUnknownInfo = New LexiconConversionTaskStatisticInfo("Unknown lexicons: {0}", {"{0}"}, 0, LexiconConversionStatus.Warning) With {.CustomNumberInterpret = "{0}"}
            Dim totalEmptyInfo = New LexiconConversionTaskStatisticInfo("Empty lexicons: {0}", {"{0}"}, 0, LexiconConversionStatus.Warning) With {.CustomNumberInterpret = "{0}"}
            infos("Total lexicons") = totalInfo
            For Each lexiconKey In Lexicon.Keys
                ' A key accepted by Gfx is grouped under Gfx's key for "XXX"; otherwise the prefix
                ' before the first dot is the category. A key with no dot, or one that starts with
                ' a dot, counts as unknown and is not added to any total.
                If Encoding.Gfx.IsValidKey(lexiconKey) Then
                    args(0) = Encoding.Gfx.GetLexiconKey("XXX")
                ElseIf lexiconKey.IndexOf(".") > 0 Then
                    args(0) = lexiconKey.Substring(0, lexiconKey.IndexOf("."))
                Else
                    totalUnknownInfo.Step()
                    Continue For
                End If
                ' Description entries may be empty without counting as empty lexicons.
                If String.IsNullOrEmpty(Lexicon.Item(lexiconKey)) AndAlso Not lexiconKey.EndsWith(".Description") Then totalEmptyInfo.Step()

                ' Example: for the keys Resource.A.Name, Resource.B.Description (empty) and Plain,
                ' none valid for Gfx, this gives Resource 2, total 2, unknown 1 and empty 0.
                If Not infos.ContainsKey(args(0)) Then infos(args(0)) = New LexiconConversionTaskStatisticInfo(taskKey, args, 2, LexiconConversionStatus.None) With {.CustomNumberInterpret = "{0}"}

                DirectCast(infos(args(0)), LexiconConversionTaskStatisticInfo).Step()
                totalInfo.Step()
            Next
            ' The warning entries are returned only when they counted at least one key.
            If totalUnknownInfo.VisitedNumber > 0 Then infos("Unknown lexicons") = totalUnknownInfo
            If totalEmptyInfo.VisitedNumber > 0 Then infos("Empty lexicons") = totalEmptyInfo

            Return infos.Values
        End Function

    End Class

    Public Class SnippetFileInfo
        Inherits FileInfo

        Private m_Loaded As Boolean

        Public ReadOnly Property Loaded As Boolean
            Get
                Return m_Loaded
            End Get
        End Property

        Private Property SnippetHolder As Model.CodeLibrary.CodeSnippetPlaceHolder

        ''' <summary>
        ''' Copies the holder's resources on first access and returns that same list afterwards;
        ''' SnippetHolder must already be loaded.
        ''' </summary>
        Public ReadOnly Property Resources As List(Of Model.Configuration.ResourceUsageInfo)
            Get
                If m_Resources Is Nothing Then
                    m_Resources = New List(Of Model.Configuration.ResourceUsageInfo)
                    For Each resourceinfo In Me.SnippetHolder.Resources
                        m_Resources.Add(resourceinfo)
                    Next

                End If

                Return m_Resources
            End Get
        End Property
        Private m_Resources As List(Of Model.Configuration.ResourceUsageInfo)

        Public ReadOnly Property Shapes As List(Of Model.Shapes.Shape)
            Get
                ' Keeps only the snippet items that are shapes.
                If m_Shapes Is Nothing Then
                    m_Shapes = New List(Of Model.Shapes.Shape)
                    For Each s In Me.SnippetHolder.Snippet
                        If TypeOf s Is Model.Shapes.Shape Then m_Shapes.Add(DirectCast(s, Model.Shapes.Shape))
                    Next
                End If
                Return m_Shapes
            End Get
        End Property
        Private m_Shapes As List(Of Model.Shapes.Shape)

        Public ReadOnly Property Enumerations As List(Of Model.CustomEnumerations.Enumeration)

            Get
                If m_Enumerations Is Nothing Then

                    m_Enumerations = New List(Of Model.CustomEnumerations.Enumeration)
                    ' A holder without enumerations gives an empty list rather than Nothing.
                    If Me.SnippetHolder.Enumerations IsNot Nothing Then
                        m_Enumerations.AddRange(Me.SnippetHolder.Enumerations.ToArray())
                    End If
                End If

                Return m_Enumerations

            End Get
        End Property

        Private m_Enumerations As List(Of Model.CustomEnumerations.Enumeration)

        ''' <summary>
        ''' The input path is the source's Name, and the output path is derived from the source.
        ''' </summary>
        Public Sub New(filename As FileInfo)
            MyBase.New(filename.Name)
            Me.CreateOutputFileName(filename)
            Me.DisableGlobalProcessingInCaseError = False
        End Sub


        Private Sub CreateOutputFileName(file As FileInfo)
            Dim folderbase = TryCast(file, FolderBasedOutputFileInfo)
            ' For a folder-based source, the input's path relative to InputBaseDirectory is placed
            ' under OutputBaseDirectory. For example, input base C:\in, name C:\in\sub\a.snp and
            ' output base D:\out\ give D:\out\sub\a.snp. Name has to start with InputBaseDirectory
            ' for the Substring to line up.
            If folderbase IsNot Nothing AndAlso Not [String].IsNullOrEmpty(folderbase.InputBaseDirectory) Then
                OutputFileName = String.Format("{0}\{1}", folderbase.OutputBaseDirectory.TrimEnd(CChar("\")), folderbase.Name.Substring(folderbase.InputBaseDirectory.Length).Trim(CChar("\")))
            Else
                OutputFileName = If([String].IsNullOrEmpty(file.OutputFileName), "", file.OutputFileName)
            End If
        End Sub

        Public Overrides Sub Load()
            ' Loading is done once; later calls keep the existing holder, and the cached lists
            ' stay valid.
            If m_Loaded Then Exit Sub

            Try
                Using stream As New FileStream(Me.Name, FileMode.Open, FileAccess.Read)
                    Me.SnippetHolder = Model.CodeLibrary.CodeLibraryStreamManager.Instance.OpenSnippet(stream)
                    m_Loaded = True
                End Using
            Catch ex As Exception
                ' The file is flagged so it cannot be processed, and the innermost exception is
                ' passed on as the cause.
                Me.CannotProcessing = True
                Throw New Exception(String.Format("The file may not be a valid snippet: {0}", ex.GetBaseException().Message), ex.GetBaseException())
            End Try

        End Sub

        Public Overrides Sub Save()
            Dim outputDirectory As String = IO.Path.GetDirectoryName(OutputFileName)

            If Not Directory.Exists(outputDirectory) Then
                Directory.CreateDirectory(outputDirectory)
            End If

            Me.SnippetHolder.SaveToFile(OutputFileName)
        End Sub
    End Class

    Public Class ProjectJSonFileInfo
        Inherits ProjectDG5FileInfo

        Public Sub New(file As FileInfo)
            MyBase.New(file)
        End Sub

        Public Sub New(filename As String, value As String)
            MyBase.New(filename, value)
        End Sub

    End Class

    Public Class ProjectDG5FileInfo
        Inherits FileInfo

        Public ReadOnly Property PathInfos As List(Of PathInfo) = New List(Of PathInfo)

        Public Sub New(file As FileInfo)
            ' Copies the source's name, text and output path.
            MyBase.New(file.Name, file.Value)
            Me.OutputFileName = file.OutputFileName
        End Sub

        Public Sub New(filename As String, value As String)
            MyBase.New(filename, value)
        End Sub

        Public Overrides Sub Load()
            ' Reads the whole file into Value as text; Save writes Value unchanged to
            ' OutputFileName.
            Me.Value = File.ReadAllText(Me.Name)
        End Sub

        Public Overrides Sub Save()
            Dim outputDirectory As String = IO.Path.GetDirectoryName(OutputFileName)

            If Not Directory.Exists(outputDirectory) Then
                Directory.CreateDirectory(outputDirectory)
            End If

            File.WriteAllText(OutputFileName, Me.Value)
        End Sub
    End Class
End Namespace
