' Drives the application's main window and its dialogs inside the test process, checking what a
' user would see in five places: the server connection dialog, an added text document, a
' duplicated sheet, a password-protected project file, and the project converter, plus a
' measurement-system change. Modal dialogs are answered by a WinForms Timer whose Tick handler
' runs inside the dialog's own message loop, finds the visible form in Application.OpenForms, and
' fills it in or closes it. Start and MainUI take the application object out of a shown Main form,
' and AddTextDocument relies on the project that Start creates.
Imports System.Reflection
Imports System.Windows.Forms
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Compatibility
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Startup
Imports Braretix.Plugin

''' <summary>
''' GFX (038) in-process under Xvfb: the server connection dialog opened twice in one run (019), a text document
''' added and typed in, a password-protected project saved to a file and opened again, and the project converter
''' with the shipped and a custom rule file (032); a measurement system changed on a LON controller.
''' </summary>
Public Class GfxProjectFileTests

    ''' <summary>
    ''' Each ConnectToServer call blocks in a modal ServerConnection dialog. The timer callback
    ''' takes two snapshots of the parameter controls, one before and one after a server-type
    ''' switch, then closes the dialog so the call can return.
    ''' </summary>
    <Fact>
    Public Sub ASecondConnectToServerShowsTheParametersOfEachServerTypeAgain()
        ' As GFX's start makes it, with the server types GFX registers.
        Dim manager = CType(Activator.CreateInstance(GetType(DirectConnectionManager), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GplApplicationRuntimeManager.Instance}, Nothing), DirectConnectionManager)
        ' Collects the parameter controls from both dialogs and both snapshots of each. The
        ' assertion expects four entries in all.
        Dim shown As New List(Of Control)
        ' Remembers dialogs already handled, so a dialog that is still visible while closing is
        ' not handled again on a later tick.
        Dim dialogs As New HashSet(Of Form)
        ' A WinForms Timer ticks on the UI thread, so its handler still runs while ConnectToServer
        ' is blocked in the modal dialog's loop.
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ' Ticks that come before the dialog appears find nothing and return without
                    ' effect.
                    Dim dialog = Application.OpenForms.OfType(Of ServerConnection)().FirstOrDefault(Function(f) f.Visible AndAlso Not dialogs.Contains(f))
                    If dialog Is Nothing Then Return
                    dialogs.Add(dialog)
                    Dim panel = dialog.Controls.Find("pnlParameters", True).Single()
                    shown.AddRange(panel.Controls.Cast(Of Control)())
                    Dim types = CType(dialog.Controls.Find("cbServerType", True).Single(), ComboBox)
                    ' Choosing the last item makes the dialog show that type's parameters in
                    ' pnlParameters. The next line captures them.
                    types.SelectedIndex = types.Items.Count - 1 ' the user switches to another server type
                    shown.AddRange(panel.Controls.Cast(Of Control)())
                    ' Closing ends the modal loop, so the first ConnectToServer returns and the
                    ' second can open a new dialog.
                    dialog.Close()
                End Sub
            timer.Start()
            manager.ConnectToServer()
            manager.ConnectToServer()
        End Using

        Assert.Equal(4, shown.Count)
        ' A control that was captured earlier and then disposed by the type switch or by the
        ' second dialog fails this check.
        Assert.All(shown, Sub(parameters) Assert.False(parameters.IsDisposed))
    End Sub

    <Fact>
    Public Sub AnAddedTextDocumentKeepsTheTypedText()
        Using main As New Forms.Main()
            Dim app = Start(main)
            ' AddTextDocument writes into the view's text box, so the document's Text only holds
            ' the words if the view passes them to the model.
            Dim document = AddTextDocument(app, "Boiler room notes")

            Assert.Contains("Boiler room notes", document.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ADuplicatedProgrammingSheetHoldsTheBlocksOfItsOriginal()
        Using main As New Forms.Main()
            Dim app = Start(main)
            ' The platform is set before the sheet is looked up. Single then needs exactly one
            ' drawing document in the project.
            app.ProjectManager.Project.SetDevicePlatform(New Platforms.IP.IPPlatform(New Network.Data.DynamicDevice(), Nothing))
            Dim sheet = app.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().Single()
            sheet.Shapes.Add(New Shapes.Blocks.Absolute())

            app.ProjectManager.DuplicateDocument(sheet) ' Project Explorer > Duplicate

            ' The copy is the only drawing document other than the original. Single fails if
            ' duplication added none or more than one.
            Dim copy = app.ProjectManager.Project.Documents.OfType(Of DrawingDocument)().Single(Function(d) d IsNot sheet)
            Assert.Single(copy.Shapes.OfType(Of Shapes.Blocks.Absolute)())
        End Using
    End Sub

    <Fact>
    Public Sub AProjectSavedToAFileIsSavedAndOpensAgainWithItsPasswordAndDocuments()
        ' The folder is disposed only after both windows are closed, so the saved file outlives
        ' the first window.
        Using folder As New TempFolder()
            Dim fileName = Path.Combine(folder.Path, "Plant.gfx")
            Using main As New Forms.Main()
                Dim app = Start(main)
                AddTextDocument(app, "Boiler room notes")
                app.ProjectManager.Project.Password = "secret"

                app.ProjectManager.Project.SaveToFile(fileName, True) ' as File > Save To File does
                ' With no unsaved changes left, CloseProject(True) has nothing to ask. A save
                ' prompt would be a modal dialog with nothing to answer it.
                Assert.False(app.ProjectManager.Project.HasChanged)
                Assert.True(app.CloseProject(True)) ' nothing left to save: no question asked
            End Using

            ' A second, fresh main window opens the file, and its timer answers the password
            ' prompt that the import shows modally.
            Using main As New Forms.Main(), timer As New Timer() With {.Interval = 100}
                main.Show()
                Dim app = MainUI(main)
                AddHandler timer.Tick,
                    Sub()
                        ' The validation form appears because the project was saved with a
                        ' password. Typing the same password and clicking OK lets the import
                        ' continue.
                        Dim form = Application.OpenForms.OfType(Of Forms.ProjectValidationForm)().FirstOrDefault(Function(f) f.Visible)
                        If form Is Nothing Then Return
                        form.Controls.Find("TextBoxPassword", True).Single().Text = "secret"
                        CType(form.Controls.Find("ButtonOK", True).Single(), Button).PerformClick()
                    End Sub
                timer.Start()
                Assert.True(app.ImportProjectFromFile(fileName, True)) ' as File > Recent Projects does

                Dim project = app.ProjectManager.Project
                ' The reopened project must keep the password, the drawing document and the typed
                ' text.
                Assert.Equal("secret", project.Password)
                Assert.Single(project.Documents.OfType(Of DrawingDocument)())
                Assert.Contains("Boiler room notes", project.Documents.OfType(Of TextDocument)().Single().Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TheShippedConversionRulesChangeNothingAndACustomRuleFileActs()
        ' The converter works on a project built without any window, so the test needs no UI.
        Using project As New Project(), folder As New TempFolder()
            Dim sheet As New DrawingDocument()
            project.Documents.Add(sheet)
            sheet.Shapes.Add(New Shapes.Blocks.Hysteresis())
            Dim converter As New ProjectConverter()

            ' The loaded default rules must leave the hysteresis block in place: one block before
            ' conversion, still one after.
            converter.LoadDefaultRules() ' File > Convert Project
            converter.ConvertProject(project, Nothing)
            Assert.Single(project.GetShapesOfType(GetType(Shapes.Blocks.Hysteresis)))

            Dim rules = Path.Combine(folder.Path, "rules.xml")
            ' A rule file with a single DeleteBlock entry naming the hysteresis type. After the
            ' second conversion no such block may remain.
            File.WriteAllText(rules, "<Rules><DeleteBlock type="".Hysteresis"" /></Rules>")
            converter.LoadRulesFromFile(rules) ' File > Convert Project > custom file
            converter.ConvertProject(project, Nothing)
            Assert.Empty(project.GetShapesOfType(GetType(Shapes.Blocks.Hysteresis)))
        End Using
    End Sub

    <Fact>
    Public Sub AMeasurementSystemChangedInTheProjectReachesTheControllersNetworkVariables()
        ' The shared helper runs the body against a controller named Controller2. It passes the
        ' application, the main window and the list of dialogs that appeared.
        GfxLonBuildTests.WithGfxOn("Controller2", Nothing,
            Sub(app, main, dialogs)
                Dim device = CType(app.DevicePlatform.Device, Network.Data.Lon.LonDevice)
                ' Single needs exactly one network variable named nvoTemp across all LonMark
                ' objects of the device.
                Dim variable = device.LonMarkObjects.Cast(Of Network.Data.Lon.LonMarkObject)().SelectMany(Function(o) o.NetworkVariables).Single(Function(v) v.Name = "nvoTemp")

                app.ProjectManager.Project.MeasurementSystem = Network.Data.MeasurementSystem.US ' Project properties > Measurement System

                ' The variable shows its type's default format for US (the stand-in's format file has SI ones only, so that one).
                Assert.Equal(CType(variable.Format.FormatConverter.GetDefaultUSConversion(), Network.Data.Lon.Drf.RootFormatConversionInfo).FormatName, variable.Format.FullFormatName)
                ' The unit change must not have opened any dialog.
                Assert.Empty(dialogs)
            End Sub)
    End Sub

    ''' <summary>
    ''' Shows the window, takes its application object, and opens a new project without the usual
    ''' prompt path that the False argument selects.
    ''' </summary>
    Private Shared Function Start(main As Forms.Main) As GplApplication
        main.Show()
        Dim app = MainUI(main)
        app.CreateNewProject(False)
        Return app
    End Function

    ''' <summary>
    ''' The application object is held in a private field of Main. DoEvents first processes the
    ''' messages still pending from Show, so the form's load has run before the field is read.
    ''' </summary>
    Private Shared Function MainUI(main As Forms.Main) As GplApplication
        Application.DoEvents()
        Return CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
    End Function

    ''' <summary>Project Explorer > Add > Text Document, then the text typed into its view.</summary>
    Private Shared Function AddTextDocument(app As GplApplication, text As String) As TextDocument
        ' Creates the document through the text document support, as the Add menu does. The next
        ' line's Single assumes the project held no text document before, so calling this twice in
        ' one project fails.
        app.DocumentSupportManager.SupportedDocuments.OfType(Of Documents.TextDocumentSupport)().Single().CreateNewDocument(app)
        Dim document = app.ProjectManager.Project.Documents.OfType(Of TextDocument)().Single()
        ' Activating the document gives it a controller and view. DoEvents lets the view build its
        ' controls before rtbText is looked up.
        app.ProjectManager.ActivateDocument(document)
        Application.DoEvents()
        CType(app.ProjectManager.GetDocumentControllerFromDocument(document).View, Control).Controls.Find("rtbText", True).Single().Text = text
        Return document
    End Function

End Class
