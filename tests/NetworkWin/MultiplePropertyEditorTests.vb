' The test binds MultiplePropertyEditor to a property whose value is a Component holding a
' Boolean, a String and a Double property. It checks that each child gets the editor for its value
' type: boolean, text and numeric. It also checks the text editor's label, that the numeric editor
' hides units for a property without units, and that an edit written back through validation
' reaches the child property.
Imports System.Windows.Forms
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

''' <summary>The editor that lays out one default editor per child of a bound property (ShortStack configurators of 038).</summary>
Public Class MultiplePropertyEditorTests

    ''' <summary>
    ''' FindEditors recurses into every control, including editors, because the child editors sit
    ''' inside the bound editor's layout.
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
    Public Sub EachChildPropertyGetsTheDefaultEditorOfItsType()
        Dim settings As New Component("Settings")
        Dim enabled As New GenericProperty(Of Boolean)(settings, "Enabled", True)
        Dim label As New GenericProperty(Of String)(settings, "Label", "first")
        Dim speed As New GenericProperty(Of Double)(settings, "Speed", 2.5)
        settings.AddProperty(enabled)
        settings.AddProperty(label)
        settings.AddProperty(speed)
        ' The owner "Pump" differs from the settings component; the children come from the
        ' component held as the value, not from the owner.
        Dim group As New GenericProperty(Of Component)(New Component("Pump"), "Settings", settings)

        Using form As New Form()
            Dim editor As New MultiplePropertyEditor()
            form.Controls.Add(editor)
            form.Show()
            editor.BoundProperty = group
            ' DoEvents lets the child editors be created before they are searched.
            Application.DoEvents()

            Dim editors = FindEditors(editor)
            Assert.IsType(Of BooleanPropertyEditor)(editors.Single(Function(e) e.BoundProperty Is enabled))
            Dim text = Assert.IsType(Of TextPropertyEditor)(editors.Single(Function(e) e.BoundProperty Is label))
            ' The displayed name is the property name followed by a colon: "Label" shows as
            ' "Label:".
            Assert.Equal("Label:", text.PropertyName)
            Dim numeric = Assert.IsType(Of NumericPropertyEditor)(editors.Single(Function(e) e.BoundProperty Is speed))
            ' A property without units shows no units.
            Assert.Equal(UnitsDisplayMode.Hidden, numeric.UnitsDisplayMode)

            text.GetActiveControl().Text = "second"
            ' Validation writes the typed text to the child property "Label", which is the one
            ' bound to this editor.
            text.PerformValidation()
            Assert.Equal("second", label.Value)
        End Using
    End Sub

End Class
