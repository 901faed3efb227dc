Namespace Lexicon
    ''' <summary>
    ''' The kinds of progress event a listener of LexiconManager.LexiconConversionStatusUpdate
    ''' tells apart. LexiconConversionInfoArgs.InfoType carries LexiconConversionStatus flags, so
    ''' the kinds LexiconManager.Run raises are named after the status bit it sends for them: a
    ''' group start (Session), a file start (TaskStarted) and a finished task (TaskExecuted, with the
    ''' task's own result bits). The other kinds are never raised and hold bits no status uses.
    ''' </summary>
    <Flags()> Public Enum LexiconConversionInfoType
        None = 0
        TaskGroupEndEvent = LexiconConversionStatus.Session
        Information = LexiconConversionStatus.TaskStarted
        ExcelFileEvent = LexiconConversionStatus.TaskExecuted
        SolutionBeginTask = 1024
        NewLineEvent = 2048
        ConversionBeginEvent = 4096
        ConversionFinishEvent = 8192
        TaskEndEvent = 16384
        GroupEvent = 32768
    End Enum
End Namespace
