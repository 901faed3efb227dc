Imports System.Windows.Forms
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Win.Lon

''' <summary>The LON value editors of part 010 (the NeuronChip value dialog of 038 shows a field in a MultipleValueEditor).</summary>
Public Class LonValueEditorTests

    <Fact>
    Public Sub AFieldBoundToTheMultipleValueEditorShowsItsValue()
        ' A one-byte scalar field, described as a type file describes it (its setters are the reader's).
        Dim info As New NodeInfo()
        GetType(NodeInfo).GetProperty("Type").SetValue(info, NodeType.UnsignedShort)
        GetType(NodeInfo).GetProperty("Size").SetValue(info, 1)
        GetType(NodeInfo).GetProperty("Name").SetValue(info, "Speed")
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
