' Fills a custom ShortStack input's lookup table with four input levels and opens the lookup table
' window in state-text mode. It then clicks OK and checks that the window closed, that no
' UI-thread exception was raised, and that each row got its state number.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.UI.UIPlatforms.ShortStack
Imports Braretix.Network.Data.Units

''' <summary>The lookup table of a ShortStack hardware input (032), edited in GFX's lookup table window (038).</summary>
Public Class ShortStackLookupTableConfigurationTests

    <Fact>
    Public Sub ACustomInputsStateTableIsAcceptedWithTheStateOfEachRow()
        Dim errors As New List(Of Exception)
        ' Exceptions thrown in form event handlers go to Application.ThreadException rather than
        ' to the test, so they are collected here and checked once the window is gone.
        Dim handler As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
        AddHandler Application.ThreadException, handler
        Dim input As New ShortStackHardwareInputResource(0) ' a Custom input, whose "..." opens the table in state-text mode
        For i = 0 To input.LookupTable.Value.Entries.Count - 1 ' four input levels, 2, 4, 6 and 8 V
            ' For i = 0 to 3 this gives x = 2, 4, 6 and 8, and every later row gets x = 0. All y
            ' values start at 0, so any state numbers must come from the window.
            input.LookupTable.Value.Entries(i).SetValues(If(i < 4, 2 * (i + 1), 0), 0)
        Next
        Try
            Using dialog As New LookupTableConfiguration() With {.Resource = input, .InputMinValue = 0, .InputMaxValue = 10, .InputUnits = UnitsManager.GetUnit(EngineeringUnits.Volts), .LookupTableMode = LookupTableMode.StateTextMode}
                dialog.Show()
                ' Lets the shown window process its pending messages before OK is clicked.
                Application.DoEvents()
                CType(dialog.Controls.Find("btnOK", True).Single(), Button).PerformClick()
                Application.DoEvents()
                Assert.False(dialog.Visible, "OK closes the window")
            End Using
        Finally
            ' The handler is removed in Finally, so a failed assertion does not leave it attached
            ' for other tests.
            RemoveHandler Application.ThreadException, handler
        End Try
        Assert.Empty(errors)
        ' OK has numbered the four rows 1 to 4, so "2:1" means input 2 V is state 1. The fifth
        ' row, with x = 0, keeps y = 0.
        Assert.Equal({"2:1", "4:2", "6:3", "8:4", "0:0"}, input.LookupTable.Value.Entries.Take(5).Select(Function(entry) entry.XValue.Value & ":" & entry.YValue.Value))
    End Sub

End Class
