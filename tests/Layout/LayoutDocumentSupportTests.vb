' Shows the main window and reads its private application object. It creates a project and checks
' that exactly one LayoutDocumentSupport is registered. It then runs the layout tool's click
' handler through reflection. The new document must be the last one in the project and the active
' document, and its view must show its layout template.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Layout.Default.Documents
Imports Braretix.Gpl.UI

''' <summary>The GFX main window (038) adds a configuration-assistant sheet (004) through the document support it registers by name.</summary>
Public Class LayoutDocumentSupportTests

    <Fact>
    Public Sub TheAddMenuCreatesAndOpensALayoutDocument()
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            Assert.Single(app.DocumentSupportManager.SupportedDocuments.OfType(Of LayoutDocumentSupport)())

            Dim addTool = app.ToolBars.Tools("DocumentSupport_NewLayoutDocument")
            ' OnToolClick is non-public, so it is invoked directly in place of a real click.
            addTool.GetType().GetMethod("OnToolClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(addTool, Nothing)
            ' Lets the messages from opening the document run before the asserts.
            Application.DoEvents()

            Assert.IsType(Of DefaultLayoutDocument)(app.ProjectManager.Project.Documents.Last())
            Dim controller = Assert.IsType(Of Global.Braretix.Gpl.Layout.Default.Views.DefaultLayoutDocumentController)(app.ProjectManager.ActiveDocument)
            Assert.True(CType(controller.View, Global.Braretix.Gpl.Layout.Default.Views.DefaultLayoutDocumentView).LayoutTemplate.Visible)
        End Using
    End Sub

End Class
