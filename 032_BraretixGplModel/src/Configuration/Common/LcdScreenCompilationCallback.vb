' Callback that receives the LCD screen manager and a stream holding its compiled data.
Imports System.IO

Namespace Configuration.Common
    Public Delegate Sub LcdScreenCompilationCallback(manager As LcdScreenConfigurationManager, compiledDataStream As Stream)

End Namespace
