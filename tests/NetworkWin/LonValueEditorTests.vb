Imports System.Windows.Forms
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Win.Lon

''' <summary>The LON value editors of part 010 (the NeuronChip value dialog of 038 shows a field in a MultipleValueEditor).</summary>
Public Class LonValueEditorTests

    <Fact>
    Public Sub AFieldBoundToTheMultipleValueEditorShowsItsValue()
        ' A one-byte scalar field, described as a type file describes it (its setters are the reader's).
        Dim info As New NodeInfo()
        For Each setting In {("Type", CObj(NodeType.UnsignedShort)), ("Size", CObj(1)), ("Name", CObj("Speed"))}
            GetType(NodeInfo).GetProperty(setting.Item1).SetValue(info, setting.Item2)
        Next
        Dim field As New ScalarTreeNode(Nothing, info, 0, 255, 1, 0, 0)
        field.Value = 42

        Using form As New Form()
            Dim editor As New MultipleValueEditor() With {.InheritObject = False}
            form.Controls.Add(editor)
            form.Show()
            editor.ObjectToBind = field
            Application.DoEvents()

            Dim text = editor.Controls.Find("txtValue", True).Single()
            Assert.Equal("42", text.Text)
        End Using
    End Sub

End Class
