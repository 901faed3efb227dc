' Records sheet edits in a command history and steps through them. The first test checks that
' added commands are kept in order and each raises CommandExecuted. The second places blocks on a
' sheet and steps through Undo and Redo, with the sheet's shapes checked after each step.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Shapes.Blocks

''' <summary>A history of a programming sheet's edits (032's CommandHistory), as Undo and Redo step through it.</summary>
Public Class CommandHistoryTests

    <Fact>
    Public Sub EveryEditAddedBeforeAnUndoIsRecorded()
        Dim sheet As New DrawingDocument("Sheet")
        Dim history As New CommandHistory()
        Dim executed = 0
        ' Counts the executed events raised by Add.
        AddHandler history.CommandExecuted, Sub() executed += 1
        history.Clear()
        Dim edits As Command() = {New AddShape(sheet, New Absolute()), New AddShape(sheet, New Absolute()), New AddShape(sheet, New Absolute())}

        For Each edit In edits
            history.Add(edit)
        Next

        Assert.Equal(edits, history.Commands)
        Assert.Equal(3, executed)
    End Sub

    <Fact>
    Public Sub RedoBringsBackTheEditsUndoneOneAfterAnother()
        Dim sheet As New DrawingDocument("Sheet")
        Dim history As New CommandHistory()
        history.Clear()
        Dim blocks As Absolute() = {New Absolute(), New Absolute(), New Absolute()}
        For Each block In blocks
            sheet.Shapes.Add(block)
            history.Add(New AddShape(sheet, block))
        Next

        history.Undo()
        history.Undo()
        history.Redo()
        ' Three blocks, two undone and one redone, leaves the first two.
        Assert.Equal(blocks.Take(2), sheet.Shapes.OfType(Of Absolute)())
        history.Undo()
        Assert.Equal(blocks.Take(1), sheet.Shapes.OfType(Of Absolute)())
        history.Redo()
        history.Redo()
        Assert.Equal(blocks, sheet.Shapes.OfType(Of Absolute)())
        ' Every undone edit has been redone, so there is nothing left to redo.
        Assert.False(history.CanRedo)
    End Sub

End Class
