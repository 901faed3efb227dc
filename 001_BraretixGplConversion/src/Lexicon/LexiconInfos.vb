' Describes a file taking part in a lexicon conversion together with the task infos recorded for
' it, and groups such files under a named task group. A file reports a combined status and its
' first error message by walking its own infos, each info's detail infos and, recursively, its
' child files. The base file has no children; overriding classes can supply children and their own
' loading and saving. Shared helpers extract an extension and copy stream contents.
Namespace Lexicon
    Public Class FileInfo
        Inherits BasicInfo

        Private _Name As String

        Public ReadOnly Property Name() As String
            Get
                Return Me._Name
            End Get
        End Property

        Private _Value As String

        Public Property Value() As String
            Get
                Return Me._Value
            End Get
            Set
                Me._Value = Value
            End Set
        End Property

        Private _Extension As String

        Public ReadOnly Property Extension() As String
            Get
                Return Me._Extension
            End Get
        End Property

        Private _OutputFileName As String

        Public Overridable Property OutputFileName() As String
            Get
                Return Me._OutputFileName
            End Get
            Set
                Me._OutputFileName = Value
            End Set
        End Property

        Private _Description As String

        Public Property Description() As String
            Get
                Return Me._Description
            End Get
            Set
                Me._Description = Value
            End Set
        End Property

        Private _DisableGlobalProcessingInCaseError As Boolean

        Public Property DisableGlobalProcessingInCaseError() As Boolean
            Get
                Return Me._DisableGlobalProcessingInCaseError
            End Get
            Set
                Me._DisableGlobalProcessingInCaseError = Value
            End Set
        End Property

        Public Overridable ReadOnly Property FileType() As String
            Get
                ' Upper-case form of the lower-case extension, for example "DG5" for "Plant.dg5".
                Return Me.Extension.ToUpper()
            End Get
        End Property

        ''' <summary>
        ''' Kept apart from the inherited Infos list that the status and error walks use;
        ''' GetStatisticsInfos returns it.
        ''' </summary>
        Private _TaskSummaryInfos As List(Of LexiconConversionTaskInfo) = New List(Of LexiconConversionTaskInfo)()

        Public ReadOnly Property TaskSummaryInfos() As List(Of LexiconConversionTaskInfo)
            Get
                Return Me._TaskSummaryInfos
            End Get
        End Property

        Private _CannotProcessing As Boolean

        Public Property CannotProcessing() As Boolean
            Get
                Return Me._CannotProcessing
            End Get
            Set
                Me._CannotProcessing = Value
            End Set
        End Property

        ''' <summary>
        ''' For "C:\Jobs\Plant.DG5", DisplayName is "Plant" and Path is "C:\Jobs".
        ''' </summary>
        Public ReadOnly Property DisplayName() As String
            Get
                Return IO.Path.GetFileNameWithoutExtension(Me.Name)
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return IO.Path.GetDirectoryName(Me.Name)
            End Get
        End Property

        Public Sub New(name As String, value As String)
            Me._Name = name
            Me.Value = value
            ' The extension is the text after the last dot of the file name part, in lower case, for
            ' example "dg5" from "C:\Jobs\Plant.DG5". A dot at the start of the file name, or no dot
            ' in the file name at all, gives an empty extension.
            Dim nameStart As Integer = Me.Name.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1
            Me._Extension = If(Me.Name.LastIndexOf(".") > nameStart, Me.Name.Substring(Me.Name.LastIndexOf(".") + 1).ToLower(), String.Empty)
        End Sub

        Public Sub New(name As String)
            Me.New(name, "")
        End Sub

        Public Function TaskStatus() As LexiconConversionStatus
            Return Me.GetFileTaskStatus(Me)
        End Function

        ''' <summary>
        ''' Combines each task info's status and InfoType with Or, then descends into detail infos
        ''' and child files, so one warning anywhere in the tree sets the warning flag in the
        ''' result. Entries in Infos that are not LexiconConversionTaskInfo count as None.
        ''' </summary>
        Private Function GetFileTaskStatus(file As FileInfo) As LexiconConversionStatus
            Dim status As LexiconConversionStatus = LexiconConversionStatus.None
            For Each info As Object In file.Infos
                status = status Or Me.GetTaskInfoStatus(TryCast(info, LexiconConversionTaskInfo))
            Next

            If file.HasChild() Then
                For Each child In file.GetChildren()
                    status = status Or GetFileTaskStatus(child)
                Next
            End If

            Return status
        End Function

        Private Function GetTaskInfoStatus(info As LexiconConversionTaskInfo) As LexiconConversionStatus
            If info Is Nothing Then
                Return LexiconConversionStatus.None
            End If

            ' Both the computed status and the declared InfoType count, so an info whose InfoType
            ' carries Error marks the file even when its Status() is None.
            Dim status As LexiconConversionStatus = info.Status() Or info.InfoType
            If info.HaveDetailInfos Then
                For Each subInfo In info.GetDetailInfos()
                    status = status Or Me.GetTaskInfoStatus(subInfo)
                Next
            End If

            Return status
        End Function

        Public Function AddTaskInfo(name As String, description As String, status As LexiconConversionStatus) _
            As LexiconConversionTaskInfo
            ' The new info joins Infos, so it takes part in TaskStatus and GetErrorMessage.
            Dim taskInfo As LexiconConversionTaskInfo = New LexiconConversionTaskInfo(name, description, status)
            Me.Infos.Add(taskInfo)
            Return taskInfo
        End Function

        ''' <summary>
        ''' Gives the message of the first error in depth-first order: the file's own infos in list
        ''' order, each followed by its detail infos, before any child file. The result is an empty
        ''' string when there is no error.
        ''' </summary>
        Public Function GetErrorMessage() As String
            Dim infos As List(Of LexiconConversionTaskInfo) = New List(Of LexiconConversionTaskInfo)()
            GetFileErrorInfo(Me, infos)

            If infos.Count > 0 Then
                Return infos(0).Message
            Else
                Return String.Empty
            End If
        End Function

        Private Sub GetFileErrorInfo(file As FileInfo, ByRef infos As List(Of LexiconConversionTaskInfo))
            For Each info As Object In file.Infos
                GetTaskError(TryCast(info, LexiconConversionTaskInfo), infos)
            Next

            If file.HasChild() Then
                For Each child In file.GetChildren()
                    GetFileErrorInfo(child, infos)
                Next
            End If
        End Sub

        Private Sub GetTaskError(info As LexiconConversionTaskInfo, ByRef infos As List(Of LexiconConversionTaskInfo))
            If info Is Nothing Then
                Return
            End If

            ' Only InfoType decides whether an info counts as an error; Status() is not consulted
            ' here.
            If (info.InfoType And LexiconConversionStatus.[Error]) > LexiconConversionStatus.None Then
                infos.Add(info)
            End If

            If info.HaveDetailInfos Then
                For Each subInfo In info.GetDetailInfos()
                    GetTaskError(subInfo, infos)
                Next
            End If
        End Sub

        ''' <summary>
        ''' A plain file has no children. Overriding classes that hold other files return True here
        ''' and list them in GetChildren, which both walks follow.
        ''' </summary>
        Public Overridable Function HasChild() As Boolean
            Return False
        End Function

        Public Overridable Function GetChildren() As List(Of FileInfo)
            Return New List(Of FileInfo)()
        End Function

        ''' <summary>
        ''' Load and Save are empty here, so calling them on a plain FileInfo does nothing.
        ''' </summary>
        Public Overridable Sub Load()
        End Sub

        Public Overridable Sub Save()
        End Sub

        ''' <summary>
        ''' Unlike the constructor, this looks at the whole string, so a dot in a folder name also
        ''' counts, while a dot at position 0 gives an empty result. For example, "report.v2" gives
        ''' "v2".
        ''' </summary>
        Public Shared Function GetExtension(value As String) As String
            Return If(value.LastIndexOf(".") > 0, value.Substring(value.LastIndexOf(".") + 1).ToLower(), String.Empty)
        End Function


        ''' <summary>
        ''' Copies from the source's current position to its end. The returned MemoryStream is left
        ''' positioned at its end, so a reader must reset Position first, and the caller owns the
        ''' copy.
        ''' </summary>
        Public Shared Function CopyStream(stream As IO.Stream) As IO.Stream
            Dim memStream As IO.MemoryStream = New IO.MemoryStream()
            stream.CopyTo(memStream)
            Return memStream
        End Function

        ''' <summary>
        ''' Reads from the current position to the end; the temporary MemoryStream is disposed after
        ''' ToArray has copied its bytes out.
        ''' </summary>
        Public Shared Function ReadStream(stream As IO.Stream) As Byte()
            Using memStream As IO.MemoryStream = New IO.MemoryStream()
                stream.CopyTo(memStream)
                Return memStream.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' By default this returns the live TaskSummaryInfos list, not a copy.
        ''' </summary>
        Public Overridable Function GetStatisticsInfos() As IEnumerable(Of LexiconConversionTaskInfo)
            Return Me.TaskSummaryInfos
        End Function
    End Class

    Public Class TaskGroup
        Public Property Name As String
        Public ReadOnly Property Tasks As List(Of Task) = New List(Of Task)()
        Public ReadOnly Property Files As List(Of FileInfo) = New List(Of FileInfo)()

        ''' <summary>
        ''' The files are copied from the array into the list, so later changes to the array do not
        ''' affect the group. A Nothing array makes AddRange throw.
        ''' </summary>
        Public Sub New(name As String, files As FileInfo())
            Me.Name = name
            Me.Files.AddRange(files)
        End Sub
    End Class
End Namespace
