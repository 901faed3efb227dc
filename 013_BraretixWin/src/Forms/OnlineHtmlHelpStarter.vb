' Opens online help pages in the browser after checking the URL and the reachability of its host.
' A URL is accepted only when it is an absolute http or https URL whose host contains a fixed
' fragment. The host is then probed with a HEAD request, and failures are remembered per host for
' 30 minutes to avoid repeated waits. StartHelp appends version and context query parameters
' before launching.
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Net
Imports System.Text

Namespace Forms

    Public Class OnlineHtmlHelpStarter
        Inherits HelpStarter

        ''' <summary>
        ''' Holds the time of the last failed probe for each host name. It is kept per instance and
        ''' cleared for a host when a probe succeeds.
        ''' </summary>
        Private Property UnreachableHosts As New Dictionary(Of String, DateTime)

        Public Overrides Function CanStart(helpNamespace As String) As Boolean
            ' CanStart runs the network probe too, and StartHelp probes again.
            Return IsOnlineHtmlHelp(helpNamespace) AndAlso IsHostReachable(helpNamespace)
        End Function

        Public Overrides Function StartHelp(helpNamespace As String, helpKeyword As Integer) As Integer
            If Not IsOnlineHtmlHelp(helpNamespace) Then
                Return CInt(StartError.NotSupported)
            End If

            If Not IsHostReachable(helpNamespace) Then
                Return CInt(StartError.Unreachable)
            End If

            Try
                Dim helpFilename As String = GetOnlineHtmlHelpUrl(helpNamespace, helpKeyword)

                Return OpenHelpTopic(helpFilename)
            Catch ex As Exception
                Return CInt(StartError.Unexpected)
            End Try
        End Function

        Private Function IsOnlineHtmlHelp(helpNamespace As String) As Boolean
            Return IsValidUrl(helpNamespace)
        End Function

        Private Function GetOnlineHtmlHelpUrl(helpNamespace As String, helpKeyword As Integer) As String
            Dim queryParameters As StringBuilder = New StringBuilder(helpNamespace)

            If Not helpNamespace.Contains("?") Then
                queryParameters.Append("?")
            End If

            If Not helpNamespace.Contains("version=") Then
                ' Only Major and Minor are used. A file version that Version cannot parse throws,
                ' and StartHelp reports that as Unexpected.
                Dim version As String = Process.GetCurrentProcess()?.MainModule.FileVersionInfo.FileVersion
                Dim cleanAssemblyVersion As Version

                If Not String.IsNullOrWhiteSpace(version) Then
                    cleanAssemblyVersion = New Version(version)
                    queryParameters.Append("&version=")
                    queryParameters.Append($"v{cleanAssemblyVersion.Major}{cleanAssemblyVersion.Minor}")
                End If
            End If

            queryParameters.Append("&context=")
            queryParameters.Append(helpKeyword)

            Return queryParameters.ToString()
        End Function

        Protected Overridable Function OpenHelpTopic(helpTopicFilename As String) As Integer
            Dim helpProcess As Process = Process.Start(helpTopicFilename)
            ' A browser already running shows the page in its own process and Start returns
            ' Nothing; the help is shown all the same, so a value above the error codes is returned.
            Return If(helpProcess Is Nothing, 1, helpProcess.Id)
        End Function

        ''' <summary>
        ''' File URIs, schemes other than http and https, and hosts that do not contain the fragment
        ''' are all rejected. Relative or malformed strings fail the first check.
        ''' </summary>
        Public Shared Function IsValidUrl(input As String) As Boolean
            If Uri.IsWellFormedUriString(input, UriKind.Absolute) Then
                Dim uri As Uri = New Uri(input)

                If uri.IsFile Then
                    Return False
                End If

                If Not "http".Equals(uri.Scheme, StringComparison.InvariantCultureIgnoreCase) AndAlso Not "https".Equals(uri.Scheme, StringComparison.InvariantCultureIgnoreCase) Then
                    Return False
                End If

                If Not uri.Host.Contains("zoominsoftware.io") Then
                    Return False
                End If

                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' A host marked as failed within the last 30 minutes returns False at once, with no
        ''' request. Otherwise the wait cursor is shown during the probe, and the outcome updates
        ''' the cache.
        ''' </summary>
        Private Function IsHostReachable(helpNamespace As String) As Boolean
            Dim helpNamespaceUri As Uri = New Uri(helpNamespace)

            If Not IsHostReachableFromCache(helpNamespaceUri) Then
                Return False
            End If

            Dim hostReachableState As Boolean = False

            Try
                Cursor.Current = Cursors.WaitCursor
                hostReachableState = (GetServerResponseStatusCode(helpNamespaceUri) = HttpStatusCode.OK)

                UpdateHostReachableState(helpNamespaceUri, hostReachableState)

                Return hostReachableState
            Catch ex As Exception
                UpdateHostReachableState(helpNamespaceUri, False)

                Return False
            Finally
                Cursor.Current = Cursors.Default
            End Try
        End Function

        ''' <summary>
        ''' Error statuses make GetResponse throw, and IsHostReachable records those as unreachable.
        ''' The timeout is 5000 ms. The method is Overridable so the network call can be replaced.
        ''' </summary>
        Protected Overridable Function GetServerResponseStatusCode(helpNamespaceUri As Uri) As HttpStatusCode
            Dim request As HttpWebRequest = CType(WebRequest.Create(helpNamespaceUri), HttpWebRequest)

            request.Method = "HEAD"
            request.Timeout = 5000

            Using resp As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                Return resp.StatusCode
            End Using
        End Function

        Private Function IsHostReachableFromCache(helpNamespaceUri As Uri) As Boolean
            If UnreachableHosts.ContainsKey(helpNamespaceUri.Host) Then
                ' Once 30 minutes have passed the entry is ignored but not removed; the next probe
                ' overwrites or clears it.
                If (DateTime.Now - UnreachableHosts(helpNamespaceUri.Host)).TotalMinutes < 30 Then
                    Return False
                End If
            End If

            Return True
        End Function

        Private Sub UpdateHostReachableState(helpNamespaceUri As Uri, hostReachableState As Boolean)
            If hostReachableState Then
                UnreachableHosts.Remove(helpNamespaceUri.Host)
            Else
                UnreachableHosts(helpNamespaceUri.Host) = DateTime.Now
            End If
        End Sub

    End Class

End Namespace
