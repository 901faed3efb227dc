' Opens compiled HTML Help files through the native HtmlHelp entry point, accepting a namespace
' only when HelpStarter.GetUrlFileExtension yields .chm in any letter case, and returning the
' native result unchanged.
Namespace Forms

    Public Class ChmHelpStarter
        Inherits HelpStarter

        Const HH_HELP_CONTEXT As Integer = &HF

        Const HH_HELP_TOPIC As Integer = 0

        Private Declare Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelpA" (hwndCaller As Integer,
                                                                              ByVal pszFile As String, uCommand As Integer,
                                                                              dwData As Integer) As Integer
        Public Overrides Function CanStart(helpNamespace As String) As Boolean
            Return String.Equals(HelpStarter.GetUrlFileExtension(helpNamespace), ".chm", StringComparison.InvariantCultureIgnoreCase)
        End Function

        Public Overrides Function StartHelp(helpNamespace As String, helpKeyword As Integer) As Integer
            Dim functionReturnValue As Integer = 0

            ' Keyword 0 carries no context id, so the topic command opens the file itself; any
            ' other value, such as 1200, goes as dwData with the context command.
            If helpKeyword = 0 Then
                functionReturnValue = HtmlHelp(0, helpNamespace, HH_HELP_TOPIC, helpKeyword)
            Else
                functionReturnValue = HtmlHelp(0, helpNamespace, HH_HELP_CONTEXT, helpKeyword)
            End If

            Return functionReturnValue
        End Function
    End Class

End Namespace
