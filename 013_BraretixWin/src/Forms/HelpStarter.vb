' Base for help starters, pairing a capability test with a start call and supplying shared path
' helpers. Failures are reported as the non-positive StartError codes.
Imports System
Imports System.IO
Imports System.ComponentModel

Namespace Forms

    Public MustInherit Class HelpStarter
        Implements IHelpStarter

        ''' <summary>
        ''' Subclasses return these as integers from StartHelp, so success must be reported as a
        ''' positive value.
        ''' </summary>
        Public Enum StartError As Integer
            <Description("The start help encountered an unexpected error.")>
            Unexpected = 0
            <Description("The help namespace or help topic id can't be reached.")>
            Unreachable = -1
            <Description("The help namespace or help topic id is not valid for this help starter.")>
            NotSupported = -2
        End Enum

        Public MustOverride Function CanStart(helpNamespace As String) As Boolean Implements IHelpStarter.CanStart
        Public MustOverride Function StartHelp(helpNamespace As String, helpKeyword As Integer) As Integer Implements IHelpStarter.StartHelp

        Public Shared Function GetUrlFileExtension(helpNamespace As String) As String
            If Uri.IsWellFormedUriString(helpNamespace, UriKind.Absolute) Then
                Dim helpUri As Uri = New Uri(helpNamespace)
                Return System.IO.Path.GetExtension(helpUri.LocalPath)
            Else
                Try
                    Dim fileInfo As FileInfo = New FileInfo(helpNamespace)
                    Return fileInfo.Extension
                Catch ex As Exception

                End Try

                Return Nothing
            End If
        End Function

        Public Shared Function GetUrlFileName(helpNamespace As String) As String
            Dim fileInfo As FileInfo = New FileInfo(helpNamespace)
            Return fileInfo.Name
        End Function

    End Class

End Namespace
