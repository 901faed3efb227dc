Imports Braretix.Gpl.Model.Configuration.Common.Synchronization
Imports Braretix.Gpl.Model.Platforms.IP2

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' A read analyzer whose device is configured through requests (REST) rather than files.
    ''' </summary>
    Public Interface IRequestBasedConfigurationReadAnalyzer
        Inherits IConfigurationReadAnalyzer

        Shadows ReadOnly Property Platform As IP2Platform
    End Interface

    ''' <summary>
    ''' A write analyzer whose device is configured through requests (REST) rather than files.
    ''' </summary>
    Public Interface IRequestBasedConfigurationWriteAnalyzer
        Inherits IConfigurationWriteAnalyzer
    End Interface

End Namespace
