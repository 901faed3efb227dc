Namespace UIPlatforms.Bacnet
''' <summary>
''' This user control enable to configure a Pid loop object
''' </summary>
Partial Public Class PidLoopConfigurator

End Class


End Namespace
