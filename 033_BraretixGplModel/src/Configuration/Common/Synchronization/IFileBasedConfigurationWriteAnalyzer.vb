Namespace Configuration.Common.Synchronization

    ''' <summary>
    ''' A write analyzer whose device keeps its configuration and program as files.
    ''' </summary>
    Public Interface IFileBasedConfigurationWriteAnalyzer
        Inherits IConfigurationWriteAnalyzer
    End Interface

End Namespace
