Namespace Lexicon
    <Flags()> Public Enum LexiconConversionTasks
        None = 0
        CreateExcelFile = 1
        TranslateGfxProject = 2
        TranslateDG5Project = 4
        TranslateSnippet = 8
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
    End Enum
End Namespace
