Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI

''' <summary>013's wizard and trend-log chart opened from the GFX program (038), in-process under Xvfb.</summary>
Public Class GfxWizardTrendTests

    <Fact>
    Public Sub TheSynchronizeWizardShowsItsFirstPage()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            Dim firstPage As Control = Nothing
            ' The wizard is modal: it is looked at and cancelled from inside its own loop.
            main.BeginInvoke(New MethodInvoker(
                Sub()
                    Dim wizard = Application.OpenForms.OfType(Of UIPlatforms.Synchronization.Synchronization)().Single()
                    firstPage = FindVisible(Of UIPlatforms.Synchronization.Selection)(wizard)
                    wizard.Close()
                End Sub))
            app.Synchronize(main)

            Assert.NotNull(firstPage)
            Assert.Empty(Application.OpenForms.OfType(Of UIPlatforms.Synchronization.Synchronization)())
        End Using
    End Sub

    <Fact>
    Public Sub ALiveTrendLogBlockShowsItsChart()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            Dim block As New Shapes.Blocks.LiveTrendLog()
            CType(app.ProjectManager.Project.Documents(0), DrawingDocument).Shapes.Add(block)
            ' As the UI platform's "Live Trend Log" action opens it.
            Using trendLog As New Forms.TrendLogView() With {.Application = app, .LiveTrendLogBlock = block, .Owner = main}
                trendLog.Show()
                Application.DoEvents()

                Dim chart = trendLog.Controls.Find("TrendLogControl1", True).Single()
                Assert.True(chart.Visible)
                Assert.Equal(block.NumberOfInputs, trendLog.TrendLogManager.Series.Count)
                trendLog.Close()
                Assert.True(trendLog.IsDisposed)
            End Using
        End Using
    End Sub

    Private Shared Function FindVisible(Of T As Control)(parent As Control) As T
        For Each child As Control In parent.Controls
            If TypeOf child Is T AndAlso child.Visible Then Return CType(child, T)
            Dim found = FindVisible(Of T)(child)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

End Class
