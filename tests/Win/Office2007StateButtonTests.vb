Imports System.Windows.Forms
Imports Braretix.Win.Controls
Imports Xunit

''' <summary>The scheduler's view buttons (013 Office2007StateButton).</summary>
Public Class Office2007StateButtonTests

    <Fact>
    Public Sub CheckingAButtonUnchecksTheOthersOfItsGroupOnly()
        Using panel As New Panel()
            Dim month As New Office2007StateButton With {.GroupName = "A", .Checked = True}
            Dim day As New Office2007StateButton With {.GroupName = "A"}
            Dim other As New Office2007StateButton With {.GroupName = "B", .Checked = True}
            panel.Controls.AddRange({month, day, other})

            day.Checked = True

            Assert.False(month.Checked)
            Assert.True(day.Checked)
            Assert.True(other.Checked)
        End Using
    End Sub

End Class
