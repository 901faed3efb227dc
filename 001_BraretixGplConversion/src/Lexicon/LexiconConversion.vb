Namespace Lexicon
    <Flags()> Public Enum LexiconConversionTasks
        None = 0
        CreateExcelFile = 1
        TranslateGfxProject = 2
        TranslateDG5Project = 4
        TranslateSnippet = 8
        ''' <summary>
        ''' Names the lexicon tool uses for the same tasks, after the kind of file selected.
        ''' </summary>
        TranslateSnippetFile = TranslateSnippet
        Excel = CreateExcelFile
        Gfx = TranslateGfxProject
        DG5Text = TranslateDG5Project
        Sptx = TranslateSnippet
    End Enum
    <Flags()> Public Enum LexiconConversionStatus
        None = 0
        Session = 1
        [Step] = 2
        Warning = 4
        [Error] = 8
        ''' <summary>
        ''' Listed out of order, yet a distinct bit; the value, not the position, sets each flag.
        ''' </summary>
        TaskStarted = 128
        TaskExecuted = 16
        Skipped = 32
        Message = 64
        Task = 256
        Success = 512
        ''' <summary>
        ''' Names the lexicon tool reads: a failed task carries Error, a skipped one is shown as
        ''' cancelled, and Error together with Success (some tasks succeeded) is "not all success".
        ''' </summary>
        Failed = [Error]
        Canceled = Skipped
        Cancelled = Skipped
        Removed = Skipped
        NotAllSuccess = Success
    End Enum
End Namespace
