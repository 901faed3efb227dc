' Shows progress text for the main window in a status bar panel.
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Represents main window of the application.
''' </summary>
Public Class Main

#Region "Internal usage"


    Friend Property StatusBar() As UltraStatusPanel


    ''' <summary>
    ''' Does nothing until StatusBar is assigned; Refresh repaints at once so the text shows during
    ''' long work.
    ''' </summary>
    Public Sub UpdateProgress(ByVal value As String)
        If (StatusBar IsNot Nothing) Then
            StatusBar.Text = value
            Refresh()
        End If
    End Sub

#End Region


End Class
