' Registers the skin extension into a shown main window and checks what it changes, plus one tree
' image rule checked on a bare tree. RegisterSkin takes the window's private application object by
' reflection and registers just the named assembly from the program's folder. Both window tests
' unregister in a Finally, because the properties the skin sets are read through shared calls and
' would otherwise reach later tests.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.UI
Imports Braretix.Shared.Runtime

''' <summary>The skin plug-in (025) loaded by the GFX main window (038) as an application extension restyles the window.</summary>
Public Class SkinExtensionTests

    ''' <summary>The window shown, then the skin plug-in beside the tests registered as GFX loads its Extensions folder.</summary>
    Private Shared Function RegisterSkin(main As Forms.Main) As IApplicationExtension
        main.Show()
        Application.DoEvents()
        ' GetField gives Nothing if the field is renamed, so a rename fails here with a null
        ' reference rather than with an assertion.
        Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
        app.ApplicationExtensionManager.RegisterExtensionsFromFolder(ProgramRun.Beside(""), "RALNEZO.Gpl.Skin.Actions.dll")
        ' Fails unless exactly one registered extension has this type name, so a missing assembly
        ' or a second registration stops the test here.
        Return Assert.Single(app.ApplicationExtensionManager.RegisteredExtensions, Function(e) e.GetType().FullName = "Braretix.Gpl.Skin.SkinApplication")
    End Function

    <Fact>
    Public Sub TheSkinExtensionLoadsAndRunsItsWholePass()
        Using main As New Forms.Main()
            Dim skin = RegisterSkin(main)
            Try
                Assert.Equal(Drawing.Color.White, CustomizablePropertyManager.GetPropertyValue(GetType(Forms.TrendLogBaseForm), "HeadForeColor"))
            Finally
                skin.Unregister()
            End Try
            ' Checked after unregistering: the property must be gone, not merely set back.
            Assert.False(CustomizablePropertyManager.Exists(GetType(Forms.TrendLogBaseForm), "HeadForeColor"))
        End Using
    End Sub

    <Fact>
    Public Sub UnderTheSkinAConstantsBlankLogoHidesNothingOfItsValue()
        Using main As New Forms.Main()
            Dim skin = RegisterSkin(main)
            Try
                ' The logo made afresh, as for a constant first drawn with the skin on: its store and the block each recolour the art.
                CType(GetType(Gpl.Model.Shapes.Shape).GetField("_ImageCache", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), IDictionary).Remove(GetType(Gpl.Model.Shapes.Blocks.InternalConstantNumeric))
                Dim logo = CType(New Gpl.Model.Shapes.Blocks.InternalConstantNumeric(7.75).GetImage(), Drawing.Bitmap)
                ' Each index i maps to x = i Mod Width and y = i \ Width; for an image 16 wide, i
                ' = 35 is pixel (3, 2). Every pixel must be fully transparent.
                Assert.All(Enumerable.Range(0, logo.Width * logo.Height), Sub(i) Assert.Equal(0, logo.GetPixel(i Mod logo.Width, i \ logo.Width).A))
            Finally
                skin.Unregister()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TheSkinsNodeImagesLeaveABitmapThatANodeWithoutOneStillShows()
        Using tree As New Infragistics.Win.UltraWinTree.UltraTree()
            Dim folder As New Drawing.Bitmap(16, 16), skin As New Drawing.Bitmap(16, 16)
            Drawing.Graphics.FromImage(folder).Clear(Drawing.Color.Blue)
            Dim project = tree.Nodes.Add("Project", "Project")
            project.Tag = New Gpl.Model.Project()
            project.LeftImages.Add(folder)
            Dim notes = tree.Nodes.Add("Notes", "Notes")
            notes.Tag = "Notes"
            ' Both nodes hold the same folder bitmap, so replacing the project node's image must
            ' leave that shared instance usable and unchanged for the notes node.
            notes.LeftImages.Add(folder)
            Dim look As New Gpl.Skin.Actions.UltraAppearanceManager(Drawing.Color.White, Drawing.Color.Black, Drawing.Color.Gray, Infragistics.Win.GradientStyle.None)
            ' Keyed by the tag's full type name: the project node matches, while the notes node,
            ' tagged with a string, has no entry.
            Dim manager As New Gpl.Skin.Actions.UltraTreeAppearancesManager(look, look, look, Nothing) With {
                .NodeImages = New Dictionary(Of String, Drawing.Bitmap) From {{GetType(Gpl.Model.Project).FullName, skin}}}

            manager.Execute(tree)

            Assert.Equal(Drawing.Color.Blue.ToArgb(), CType(notes.LeftImages(0), Drawing.Bitmap).GetPixel(8, 8).ToArgb())
        End Using
    End Sub

End Class
