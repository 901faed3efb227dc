' An NLog target that writes rendered log events into one HistoryMessageLogger form, shared by
' every instance of this target, and exposes that form through IDisplayLogger. Write filters out
' background-only events unless IncludeBackGroundOnly is set. It then sends a plain message with a
' mapped severity, or an exception with flags read from event properties. Show and CloseTarget
' switch to the form's thread with BeginInvoke when called from another thread. ChangeImages
' applies optional customized images, icon and taskbar setting to the form.
Option Strict On
Option Explicit On


Imports NLog
Imports NLog.Targets
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Logging


Namespace Runtime

''' <summary>
''' History Message logger form
''' </summary>
<Target("DcLogViewer")> _
Public Class NLogHistoryMessageLoggerTarget
    Inherits NLog.Targets.TargetWithLayout
    Implements IDisplayLogger

    ''' <summary>
    ''' When False, events whose "isBackgroundOnly" property converts to True are dropped; when
    ''' True, they are logged as well.
    ''' </summary>
    Public Property IncludeBackGroundOnly As Boolean

    ''' <summary>
    ''' Shared, so every target instance logs to and shows the same form.
    ''' </summary>
    Private Shared HistoryMessageLoggerForm As New HistoryMessageLogger

    Protected Overrides Sub Write(ByVal logEvent As NLog.LogEventInfo)
        If Not IncludeBackGroundOnly AndAlso logEvent.Properties.ContainsKey("isBackgroundOnly") AndAlso CBool(logEvent.Properties("isBackgroundOnly")) Then
            Return
        End If

        ' Rendered once and used as the text on both the plain and the exception path.
        Dim msg As String = Me.Layout.Render(logEvent)

        If logEvent.Exception Is Nothing Then
            CType(HistoryMessageLoggerForm, IMessageLogger).LogMessage(msg, logEvent.LoggerName, GetSeverityFromLevel(logEvent.Level))
        Else

            ' A missing property leaves the flag False.
            Dim isUnhandled As Boolean
            If logEvent.Properties.ContainsKey("isUnhandled") Then
                isUnhandled = CBool(logEvent.Properties("isUnhandled"))
            End If

            Dim isTerminating As Boolean
            If logEvent.Properties.ContainsKey("isTerminating") Then
                isTerminating = CBool(logEvent.Properties("isTerminating"))
            End If

            HistoryMessageLoggerForm.LogError(logEvent.Exception, isUnhandled, isTerminating, msg, False)
        End If

    End Sub

    ''' <summary>
    ''' Fatal becomes Error and Warn becomes Warning. Every other level becomes Information.
    ''' </summary>
    Private Function GetSeverityFromLevel(ByVal level As LogLevel) As MessageSeverity
        Select Case level
            Case LogLevel.Fatal
                Return MessageSeverity.Error
            Case LogLevel.Warn
                Return MessageSeverity.Warning
            Case Else
                Return MessageSeverity.Information
        End Select
    End Function

    Private Delegate Sub ShowFormDelegate()

    Public Sub Show() Implements IDisplayLogger.Show
        ' BeginInvoke queues ShowForm on the form's thread and returns without waiting for it.
        If HistoryMessageLoggerForm.InvokeRequired Then
            HistoryMessageLoggerForm.BeginInvoke(New ShowFormDelegate(AddressOf ShowForm))
            Return
        End If

        ShowForm()
    End Sub

    Private Sub ShowForm()
        ' Restored first so that Show and BringToFront bring up a usable window instead of leaving
        ' it minimized.
        If HistoryMessageLoggerForm.WindowState = FormWindowState.Minimized Then
            HistoryMessageLoggerForm.WindowState = FormWindowState.Normal
        End If

        HistoryMessageLoggerForm.Show()
        HistoryMessageLoggerForm.BringToFront()
    End Sub

    Private Delegate Sub CloseFormDelegate()

    Private Sub CloseForm()
        HistoryMessageLoggerForm.Close()
    End Sub

    Protected Overrides Sub CloseTarget()

        ' The close is only queued on the form's thread, so the base CloseTarget runs before the
        ' form has actually closed.
        If HistoryMessageLoggerForm.InvokeRequired Then
            HistoryMessageLoggerForm.BeginInvoke(New CloseFormDelegate(AddressOf CloseForm))
            MyBase.CloseTarget()
            Return
        End If


        CloseForm()

        MyBase.CloseTarget()

    End Sub


    Public Sub ChangeImages() Implements IDisplayLogger.ChangeImages
        ' Each customization is applied only if defined. Image and icon failures go to the console
        ' and do not stop the remaining settings.
        If CustomizablePropertyManager.Exists(Me.GetType, "Images") Then
            Try
                CustomizablePropertyManager.InvokeMethod("ImageList", HistoryMessageLoggerForm.imgSeverity, New Object() {CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Images")})
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        If CustomizablePropertyManager.Exists(Me.GetType, "Icon") Then
            Try
                HistoryMessageLoggerForm.Icon = CType(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Icon"), System.Drawing.Icon)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If

        ' Unlike the settings above, this has no Try, so a failed conversion reaches the caller.
        If CustomizablePropertyManager.Exists(Me.GetType, "ShowInTaskbar") Then
            HistoryMessageLoggerForm.ShowInTaskbar = CBool(CustomizablePropertyManager.GetPropertyValue(Me.GetType, "ShowInTaskbar"))
        End If
    End Sub
End Class

End Namespace
