Imports NLog
Imports NLog.Targets
Imports Braretix.Shared.Runtime

Namespace Logging

    ''' <summary>
    ''' NLog target showing the last logged message in a panel of the status bar, with the image of
    ''' its level ("Information", "Warning" or "CriticalError" customized for this type).
    ''' </summary>
    <Target("UltraStatusBar")> _
    Public Class UltraStatusBarTarget
        Inherits TargetWithLayout

        Public Property Panel As Infragistics.Win.UltraWinStatusBar.UltraStatusPanel

        Protected Overrides Sub Write(ByVal logEvent As LogEventInfo)
            If Me.Panel Is Nothing Then Return
            Dim imageName As String = If(logEvent.Level >= LogLevel.Error, "CriticalError", If(logEvent.Level = LogLevel.Warn, "Warning", "Information"))
            Me.Panel.Text = Me.Layout.Render(logEvent)
            Me.Panel.Appearance.Image = CustomizablePropertyManager.GetPropertyValue(GetType(UltraStatusBarTarget), imageName)
        End Sub

    End Class

End Namespace
