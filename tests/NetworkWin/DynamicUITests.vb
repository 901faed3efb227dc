' The test binds a Component with one string property to a PropertyContainerDynamicUI on a shown
' form, then finds the editor the UI generated by walking its control tree. It checks that the
' editor shows the value and that validation writes the edited text back.
Imports System.Windows.Forms
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

''' <summary>The dynamic property UI of part 010 (run under Xvfb).</summary>
Public Class DynamicUITests

    ''' <summary>
    ''' FindEditors walks depth-first and descends into editors too, so editors nested inside other
    ''' editors are also found.
    ''' </summary>
    Private Shared Function FindEditors(parent As Control) As List(Of PropertyEditor)
        Dim result As New List(Of PropertyEditor)
        For Each child As Control In parent.Controls
            If TypeOf child Is PropertyEditor Then result.Add(CType(child, PropertyEditor))
            result.AddRange(FindEditors(child))
        Next
        Return result
    End Function

    <Fact>
    Public Sub APropertyContainerShowsATextEditorThatWritesBackItsValue()
        Dim container As New Component("Pump")
        Dim comment As New GenericProperty(Of String)(container, "Comment", "first")
        container.AddProperty(comment)

        Using form As New Form()
            Dim ui As New PropertyContainerDynamicUI()
            ui.Dock = DockStyle.Fill
            form.Controls.Add(ui)
            form.Show()
            ui.PropertyContainer = container
            ' DoEvents lets the UI finish building its editors before they are searched.
            Application.DoEvents()

            ' Single fails if the property has no editor or more than one.
            Dim editor = Assert.IsType(Of TextPropertyEditor)(FindEditors(ui).Single(Function(e) e.BoundProperty Is comment))
            Assert.Equal("first", editor.GetActiveControl().Text)

            editor.GetActiveControl().Text = "second"
            ' The new text reaches the property only once PerformValidation runs, and the assert
            ' follows that call.
            editor.PerformValidation()
            Assert.Equal("second", comment.Value)
        End Using
    End Sub

End Class
