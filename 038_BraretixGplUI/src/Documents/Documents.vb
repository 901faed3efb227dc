' Describes which document kinds the UI can host and turns each creatable kind into a toolbar
' button. Each IDocumentSupport implementation pairs a document type with its controller type and
' supplies a caption, icon, shortcut and create action. DocumentSupportManager registers the
' drawing and text supports, plus the layout support if its type can be loaded. Once application
' extensions finish registering, it builds a button for each creatable support and files it under
' the "Add" popup menu. It then enables each button on every toolbar refresh and calls the
' matching support's CreateNewDocument when that button is clicked.
Imports Braretix.Gpl.Model

Namespace Documents
    ''' <summary>
    ''' Text documents are creatable but have no keyboard shortcut, so they are reached through
    ''' their button under the Add menu.
    ''' </summary>
    Public Class TextDocumentSupport
        Implements IDocumentSupport

        Public ReadOnly Property DocumentType As Type Implements IDocumentSupport.DocumentType
            Get
                Return GetType(TextDocument)
            End Get
        End Property
        Public ReadOnly Property ControllerType As Type Implements IDocumentSupport.ControllerType
            Get
                Return GetType(TextDocumentController)
            End Get
        End Property
        Public ReadOnly Property AllowCreation As Boolean Implements IDocumentSupport.AllowCreation
            Get
                Return True
            End Get
        End Property
        ''' <summary>
        ''' Serves as the toolbar tool key and as the lookup key in DocumentSupportManager, so it
        ''' must differ from every other registered support's command name.
        ''' </summary>
        Public ReadOnly Property AddCommandName As String Implements IDocumentSupport.AddCommandName
            Get
                Return "DocumentSupport_NewTextSheet"
            End Get
        End Property
        Public ReadOnly Property AddCommandText As String Implements IDocumentSupport.AddCommandText
            Get
                Return "Text Document"
            End Get
        End Property
        Public ReadOnly Property Icon As Image Implements IDocumentSupport.Icon
            Get
                Return GplApplication.GetApplicationImage("TextDocument")
            End Get
        End Property
        Public ReadOnly Property CreationShortcut As Shortcut Implements IDocumentSupport.CreationShortcut
            Get
                Return Shortcut.None
            End Get
        End Property
        ''' <summary>
        ''' Assumes ProjectManager and its Project are set, while CanCreateNewDocument, which drives
        ''' whether the button is enabled, checks ProjectManager alone.
        ''' </summary>
        Public Sub CreateNewDocument(application As GplApplication) Implements IDocumentSupport.CreateNewDocument
            ' Create a new text sheet and add it to the Documents collection of the Project.
            Dim d As New TextDocument("New Text Document")
            application.ProjectManager.Project.Documents.Add(d)
        End Sub

        Public Function CanCreateNewDocument(application As GplApplication) As Boolean Implements IDocumentSupport.CanCreateNewDocument
            Return application.ProjectManager IsNot Nothing
        End Function
    End Class

    ''' <summary>
    ''' Keeps the registry of document supports and the toolbar buttons built from them. The
    ''' constructor subscribes to events on the application and on its extension manager, so both
    ''' must already exist.
    ''' </summary>
    Public Class DocumentSupportManager
        Private m_Application As GplApplication
        Private m_SupportedDocuments As New List(Of IDocumentSupport)
        ''' <summary>
        ''' Maps each button key, which is the support's AddCommandName, to the button and its
        ''' support, so clicks and toolbar refreshes can find both.
        ''' </summary>
        Private m_DocumentCreationTools As New Dictionary(Of String, Tuple(Of Infragistics.Win.UltraWinToolbars.ButtonTool, IDocumentSupport))
        ''' <summary>
        ''' Stays False until the registration-completed event has fired, and decides whether a
        ''' newly registered support gets its button at once or in the deferred pass.
        ''' </summary>
        Private m_ApplicationExtensionsInitialized As Boolean

        Public ReadOnly Property Application As GplApplication
            Get
                Return m_Application
            End Get
        End Property

        Public ReadOnly Property SupportedDocuments As IEnumerable(Of IDocumentSupport)
            Get
                ' Returns a copy, so callers cannot change the registry and their enumeration is
                ' unaffected by later registrations.
                Return m_SupportedDocuments.ToList()
            End Get
        End Property

        Public Sub New(application As GplApplication)
            m_Application = application

            AddHandler m_Application.RefreshingToolbarsState, AddressOf OnRefreshingToolbarsState
            ' Buttons are deferred until extensions finish registering; supports registered before
            ' then, including the built-in ones below, get their buttons in one pass.
            AddHandler m_Application.ApplicationExtensionManager.ApplicationExtensionsRegistrationCompleted, Sub() CreateDocumentSupportAddCommandAfterInitialization()
            RegisterDocumentSupport(New DrawingDocumentSupport())
            RegisterDocumentSupport(New TextDocumentSupport())
            ' The layout document (004) references this part, so it is registered by its type name when present.
            Dim layoutDocumentSupportType As Type = Type.GetType("Braretix.Gpl.Layout.Default.Documents.LayoutDocumentSupport, RALNEZO.Gpl.Layout.Default")
            ' Type.GetType returns Nothing when the type or its assembly can't be resolved, so the
            ' layout support is skipped in that case.
            If layoutDocumentSupportType IsNot Nothing Then RegisterDocumentSupport(DirectCast(Activator.CreateInstance(layoutDocumentSupportType), IDocumentSupport))
        End Sub

        ''' <summary>
        ''' Registration order matters, because GetDocumentSupport returns the first support that
        ''' matches.
        ''' </summary>
        Public Sub RegisterDocumentSupport(documentSupport As IDocumentSupport)
            m_SupportedDocuments.Add(documentSupport)
            If m_ApplicationExtensionsInitialized AndAlso documentSupport.AllowCreation Then
                CreateDocumentSupportAddCommand(documentSupport)
            End If
        End Sub

        ''' <summary>
        ''' Only supports present at this point get buttons here; any registered later get theirs
        ''' straight from RegisterDocumentSupport once the flag is True.
        ''' </summary>
        Private Sub CreateDocumentSupportAddCommandAfterInitialization()
            For Each documentSupport In m_SupportedDocuments
                If documentSupport.AllowCreation Then
                    CreateDocumentSupportAddCommand(documentSupport)
                End If
            Next
            m_ApplicationExtensionsInitialized = True
        End Sub

        ''' <summary>
        ''' The button goes into the toolbar manager's tool collection first, because the Add popup
        ''' menu refers to it by key, and an "Add" PopupMenuTool is expected to exist. A repeated
        ''' AddCommandName makes Dictionary.Add throw.
        ''' </summary>
        Private Sub CreateDocumentSupportAddCommand(documentSupport As IDocumentSupport)
            Dim addDrawingDocumentCommand As New Infragistics.Win.UltraWinToolbars.ButtonTool(documentSupport.AddCommandName)
            addDrawingDocumentCommand.SharedProps.Caption = documentSupport.AddCommandText
            addDrawingDocumentCommand.SharedProps.Shortcut = documentSupport.CreationShortcut
            addDrawingDocumentCommand.SharedProps.AppearancesSmall.Appearance.Image = documentSupport.Icon
            AddHandler addDrawingDocumentCommand.ToolClick, AddressOf OnToolClicked
            Application.ToolBars.Tools.Add(addDrawingDocumentCommand)
            DirectCast(Application.ToolBars.Tools("Add"), Infragistics.Win.UltraWinToolbars.PopupMenuTool).Tools.AddTool(addDrawingDocumentCommand.Key)
            m_DocumentCreationTools.Add(addDrawingDocumentCommand.Key, Tuple.Create(addDrawingDocumentCommand, documentSupport))
        End Sub

        ''' <summary>
        ''' Scans in registration order and returns the first support whose DocumentType accepts the
        ''' document, or Nothing. For example, DrawingDocumentSupport uses the IDrawingDocument
        ''' interface, so any implementing class matches it.
        ''' </summary>
        Public Function GetDocumentSupport(document As IDocument) As IDocumentSupport
            For Each documentSupport In m_SupportedDocuments
                If documentSupport.DocumentType.IsInstanceOfType(document) Then
                    Return documentSupport
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Re-evaluated on each refresh so the buttons follow the current state; for example, the
        ''' programming-sheet button turns off while debugging is active or when no ProjectManager
        ''' is loaded.
        ''' </summary>
        Private Sub OnRefreshingToolbarsState(sender As Object, e As EventArgs)
            For Each documentCreationTool In m_DocumentCreationTools
                documentCreationTool.Value.Item1.SharedProps.Enabled = documentCreationTool.Value.Item2.CanCreateNewDocument(Application)
            Next
        End Sub

        ''' <summary>
        ''' A key missing from the map is ignored rather than causing an error.
        ''' </summary>
        Private Sub OnToolClicked(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
            Dim documentCreationTool As Tuple(Of Infragistics.Win.UltraWinToolbars.ButtonTool, IDocumentSupport) = Nothing
            If m_DocumentCreationTools.TryGetValue(e.Tool.Key, documentCreationTool) Then
                documentCreationTool.Item2.CreateNewDocument(Application)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Its DocumentType is an interface, so it matches every IDrawingDocument implementation, yet
    ''' new sheets are always DrawingDocument instances; Ctrl+N triggers its button.
    ''' </summary>
    Public Class DrawingDocumentSupport
        Implements IDocumentSupport

        Public ReadOnly Property DocumentType As Type Implements IDocumentSupport.DocumentType
            Get
                Return GetType(IDrawingDocument)
            End Get
        End Property
        Public ReadOnly Property ControllerType As Type Implements IDocumentSupport.ControllerType
            Get
                Return GetType(DrawingDocumentController)
            End Get
        End Property
        Public ReadOnly Property AllowCreation As Boolean Implements IDocumentSupport.AllowCreation
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property AddCommandName As String Implements IDocumentSupport.AddCommandName
            Get
                Return "DocumentSupport_NewProgrammingSheet"
            End Get
        End Property
        Public ReadOnly Property AddCommandText As String Implements IDocumentSupport.AddCommandText
            Get
                Return "Programming Sheet"
            End Get
        End Property
        Public ReadOnly Property Icon As Image Implements IDocumentSupport.Icon
            Get
                Return GplApplication.GetApplicationImage("DrawingDocument")
            End Get
        End Property
        Public ReadOnly Property CreationShortcut As Shortcut Implements IDocumentSupport.CreationShortcut
            Get
                Return Shortcut.CtrlN
            End Get
        End Property
        Public Sub CreateNewDocument(application As GplApplication) Implements IDocumentSupport.CreateNewDocument
            ' Create a new programming sheet and add it to the Documents collection of the Project.
            Dim d As New DrawingDocument("New Programming Sheet")

            ' Page size and its option come from GeneralSettings before the sheet is added, so the
            ' project receives it already configured.
            d.PageSetup.PageSize = GeneralSettings.DrawingSheetPageSize
            d.PageSetup.PageSizeOption = GeneralSettings.DrawingSheetPageSizeOption

            application.ProjectManager.Project.Documents.Add(d)
            ' Refreshes thumbnail and gridline visibility for whatever ProjectManager reports as
            ' active once the sheet has been added.
            application.UpdateDocumentThumbnailVisibility(application.ProjectManager.ActiveDocument)
            application.UpdateDocumentGridlinesVisibility(application.ProjectManager.ActiveDocument)
        End Sub
        ''' <summary>
        ''' Unlike text documents, programming sheets also cannot be created while debugging is
        ''' active.
        ''' </summary>
        Public Function CanCreateNewDocument(application As GplApplication) As Boolean Implements IDocumentSupport.CanCreateNewDocument
            Return application.ProjectManager IsNot Nothing AndAlso
                application.DebugActive = False
        End Function
    End Class
End Namespace
