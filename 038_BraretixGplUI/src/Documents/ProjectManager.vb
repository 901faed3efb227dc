' Keeps a DocumentController for each opened document of one project, creating controllers on
' demand from the application's document support registry and tracking which one is active. The
' constructor subscribes to the project's document, shape, link and property events, and Dispose
' removes those handlers. Shape and link changes in documents that have a controller start a
' background compile of the project. While a project batch update is open, that compile is
' deferred through a flag so that one compile runs when the outermost batch finishes. Adding a
' controller raises DocumentAdded and then activates it; removing a document also drops
' controllers of composite blocks nested in it and closes the MDI tabs showing their views.
Imports Braretix.Gpl
Imports Braretix.Gpl.Controllers
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks


Namespace Documents

    ''' <summary>
    ''' Keeps a list of DocumentController for every open document associated with the project.
    ''' </summary>
    Public Class ProjectManager
        Implements IDisposable

#Region " Private Vars "

        ''' <summary>
        ''' Controllers in the order they were added; every lookup scans this list and matches
        ''' documents by reference.
        ''' </summary>
        Private m_Documents As New List(Of DocumentController)
        Private m_Project As Gpl.Model.Project
        ''' <summary>
        ''' Nothing until a document is activated, and it can be set back to Nothing through
        ''' ActivateDocument(Nothing).
        ''' </summary>
        Private m_ActiveDocument As DocumentController
        Private m_Application As GplApplication
        ''' <summary>
        ''' Nesting depth of BeginBatchUpdate calls; InUpdate is true while it is above zero, and
        ''' FinishBatchUpdate never lets it go below zero.
        ''' </summary>
        Private m_BatchUpdatesCount As Integer
        ''' <summary>
        ''' Set by the shape and link handlers when a compile is requested inside a batch;
        ''' FinishBatchUpdate consumes it and clears it.
        ''' </summary>
        Private m_BackgroundCompilationRequired As Boolean
#End Region

#Region " ctor() "

        ''' <summary>
        ''' Each handler added here must match a RemoveHandler in Dispose, or the project keeps this
        ''' manager reachable and keeps calling it after disposal.
        ''' </summary>
        Public Sub New(ByVal application As GplApplication, ByVal project As Model.Project)
            m_Application = application
            m_Project = project

            AddHandler m_Project.DocumentAdded, AddressOf m_Project_DocumentAdded
            AddHandler m_Project.DocumentRemoved, AddressOf m_Project_DocumentRemoved

            AddHandler m_Project.ShapeAdded, AddressOf m_Project_ShapeAdded
            AddHandler m_Project.ShapeRemoved, AddressOf m_Project_ShapeRemoved

            AddHandler m_Project.LinkCreated, AddressOf m_Project_LinkCreated
            AddHandler m_Project.LinkRemoved, AddressOf m_Project_LinkRemoved

            AddHandler m_Project.ProjectChanged, AddressOf m_Project_ProjectChanged
            AddHandler m_Project.PropertyChanged, AddressOf m_Project_PropertyChanged

            ' The project's task manager runs for the lifetime of this manager and is stopped in
            ' Dispose.
            m_Project.TaskManager.Start()
        End Sub

        ''' <summary>
        ''' Disposes the <see cref="ProjectManager"/>.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Controllers are disposed first, while the project they display still exists.
            For Each documentController As DocumentController In Documents
                documentController.Dispose()
            Next

            If m_Project IsNot Nothing Then
                m_Project.Dispose()
                Project.TaskManager.Stop()
                ' Removing the handlers stops project events from reaching this disposed instance.
                RemoveHandler m_Project.DocumentAdded, AddressOf m_Project_DocumentAdded
                RemoveHandler m_Project.DocumentRemoved, AddressOf m_Project_DocumentRemoved

                RemoveHandler m_Project.ShapeAdded, AddressOf m_Project_ShapeAdded
                RemoveHandler m_Project.ShapeRemoved, AddressOf m_Project_ShapeRemoved

                RemoveHandler m_Project.LinkCreated, AddressOf m_Project_LinkCreated
                RemoveHandler m_Project.LinkRemoved, AddressOf m_Project_LinkRemoved

                RemoveHandler m_Project.ProjectChanged, AddressOf m_Project_ProjectChanged
                RemoveHandler m_Project.PropertyChanged, AddressOf m_Project_PropertyChanged
            End If
        End Sub

#End Region

#Region " Properties "

        Public ReadOnly Property Project() As Gpl.Model.Project
            Get
                Return m_Project
            End Get
        End Property

        Public ReadOnly Property ActiveDocument() As DocumentController
            Get
                Return m_ActiveDocument
            End Get
        End Property

        Public ReadOnly Property Documents() As List(Of DocumentController)
            Get
                Return m_Documents
            End Get
        End Property

        Public ReadOnly Property Application() As GplApplication
            Get
                Return Me.m_Application
            End Get
        End Property

        ''' <summary>
        ''' True while at least one BeginBatchUpdate has no matching FinishBatchUpdate yet.
        ''' </summary>
        Public ReadOnly Property InUpdate() As Boolean
            Get
                Return (m_BatchUpdatesCount > 0)
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Sets the specified document as the active one.
        ''' </summary>
        ''' <param name="document">The DocumentController to activate.</param>
        Public Sub ActivateDocument(ByVal document As DocumentController)
            ' Activating the current document again does nothing, so FocusLost, Activate and the
            ' change event run only on a real change.
            If m_ActiveDocument Is document Then
                Return
            End If

            ' The old document loses focus before the field changes, listeners of
            ' ActiveDocumentChanged already see the new value, and the new controller's Activate
            ' runs last.
            If m_ActiveDocument IsNot Nothing Then
                m_ActiveDocument.FocusLost()
            End If

            m_ActiveDocument = document

            OnActiveDocumentChanged(EventArgs.Empty)

            ' Passing Nothing clears the active document without activating anything.
            If document IsNot Nothing Then document.Activate()
        End Sub

        ''' <summary>
        ''' Activates the document controller from this document. Will create one if nothing in the list of active documents.
        ''' </summary>
        ''' <param name="document">The <see cref="IDocument"/>.</param>
        Public Sub ActivateDocument(ByVal document As Gpl.Model.IDocument)
            ' If there is no controller yet, AddDocumentController creates one and OnDocumentAdded
            ' activates it, so the call below returns early. If no controller can be created,
            ' Nothing is passed on and the active document is cleared.
            Dim documentController As DocumentController = GetDocumentControllerFromDocument(document)

            If documentController Is Nothing Then
                documentController = DirectCast(AddDocumentController(document), DocumentController)
            End If

            ActivateDocument(documentController)
        End Sub

        ''' <summary>
        ''' Removes the document from the list of active documents, if it exists there.
        ''' </summary>
        ''' <param name="document">The <see cref="IDocument"/> to remove.</param>
        Public Sub RemoveDocument(ByVal document As Gpl.Model.IDocument)
            ' Matches are collected first and removed in a second loop, because removing from
            ' m_Documents inside its For Each would break the enumeration.
            Dim docsToRemove As New List(Of DocumentController)
            For Each documentController As DocumentController In m_Documents
                If documentController.Document Is document Then
                    docsToRemove.Add(documentController)
                ElseIf TypeOf documentController.Document Is CompositeBlock AndAlso TypeOf document Is IDrawingDocument AndAlso CType(documentController.Document, CompositeBlock).IsChildOf(CType(document, IDrawingDocument)) Then

                    ' The controller of a composite block also goes when that block is a child of
                    ' the removed drawing document, so no editor stays open for a block nested in
                    ' a deleted drawing.
                    docsToRemove.Add(documentController)

                End If
            Next
            For Each documentController As DocumentController In docsToRemove
                ' Each removal raises DocumentRemoved, which also closes the MDI tabs that show
                ' this controller's view.
                Documents.Remove(documentController)
                OnDocumentRemoved(New DocumentControllerEventArgs(documentController))
            Next
            docsToRemove.Clear()
        End Sub

        ''' <summary>
        ''' Creates a copy of the specified document in this project and activates it.
        ''' </summary>
        Public Sub DuplicateDocument(ByVal existingDocument As Gpl.Model.IDocument)
            ' The document must already have a controller, or a NullReferenceException is thrown;
            ' documents that do not implement the copy interface are ignored.
            Dim docCtrl = GetDocumentControllerFromDocument(existingDocument)
            If docCtrl Is Nothing Then Throw New NullReferenceException()
            If Not TypeOf existingDocument Is Gpl.Model.ICopyProjectDocument Then Return

            Dim copiedDocument As Gpl.Model.IDocument
            ' The controller makes the copy when it implements the copy interface itself;
            ' otherwise the document does. Either way the copy is created in this project.
            If TypeOf docCtrl Is Gpl.Model.ICopyProjectDocument Then
                copiedDocument = CType(docCtrl, Gpl.Model.ICopyProjectDocument).CopyDocumentToProject(Me.Project)
            Else
                copiedDocument = CType(docCtrl.Document, Gpl.Model.ICopyProjectDocument).CopyDocumentToProject(Me.Project)
            End If
            ' Activating the copy creates its controller if the project's DocumentAdded handler
            ' has not already done so.
            ActivateDocument(copiedDocument)
        End Sub

        Private Sub OnActiveDocumentChanged(ByVal e As EventArgs)
            RaiseEvent ActiveDocumentChanged(Me, e)
        End Sub

        Private Sub OnDocumentAdded(ByVal e As DocumentControllerEventArgs)
            RaiseEvent DocumentAdded(Me, e)
            ' Every newly added controller becomes active right after listeners are told about it.
            ActivateDocument(e.Document)
        End Sub

        Private Sub OnDocumentRemoved(ByVal e As DocumentControllerEventArgs)
            RaiseEvent DocumentRemoved(Me, e)

            ' Tabs are scanned from the last index down, so closing one cannot shift the indexes
            ' still to be checked.
            For Each tabGroup As Infragistics.Win.UltraWinTabbedMdi.MdiTabGroup In Application.MdiManager.TabGroups
                For i As Integer = tabGroup.Tabs.Count - 1 To 0 Step -1
                    If tabGroup.Tabs(i).Form Is e.Document.View Then
                        tabGroup.Tabs(i).Close()
                    End If
                Next
            Next

        End Sub

        Private Sub OnProjectBatchUpdateStarted(ByVal e As EventArgs)
            RaiseEvent ProjectBatchUpdateStarted(Me, e)
        End Sub

        Private Sub OnProjectBatchUpdateFinished(ByVal e As EventArgs)
            RaiseEvent ProjectBatchUpdateFinished(Me, e)
        End Sub

        Private Sub m_Project_DocumentAdded(ByVal sender As Object, ByVal e As Gpl.Model.DocumentEventArgs)
            ' Passing True opens every document added to the project: a controller is created,
            ' DocumentAdded is raised and the controller is activated.
            GetDocumentControllerFromDocument(e.Document, True)
        End Sub

        Private Sub m_Project_DocumentRemoved(ByVal sender As Object, ByVal e As Gpl.Model.DocumentEventArgs)
            RemoveDocument(e.Document)

            ' Removing a document compiles right away, even during a batch update, unlike the
            ' shape and link handlers.
            Application.BackgroundCompiler.CompileProject()
        End Sub

        Private Sub m_Project_ShapeAdded(ByVal sender As Object, ByVal e As ShapeEventArgs)
            ' Only shapes in documents that have a controller count; inside a batch the compile is
            ' only flagged, so many shape changes lead to one compile.
            If GetDocumentControllerFromDocument(CType(e.Shape.Document, Gpl.Model.IDocument)) IsNot Nothing Then
                If Not InUpdate Then
                    Application.BackgroundCompiler.CompileProject()
                Else
                    m_BackgroundCompilationRequired = True
                End If
            End If
        End Sub

        Private Sub m_Project_ShapeRemoved(ByVal sender As Object, ByVal e As ShapeEventArgs)
            If GetDocumentControllerFromDocument(CType(e.Shape.Document, Gpl.Model.IDocument)) IsNot Nothing Then
                If Not InUpdate Then
                    Application.BackgroundCompiler.CompileProject()
                Else
                    m_BackgroundCompilationRequired = True
                End If
            End If
        End Sub

        Private Sub m_Project_LinkCreated(ByVal sender As Object, ByVal e As LinkCreatedEventArgs)
            ' A link counts only when the blocks at both its ports lie in documents with
            ' controllers; if either end's document has none, nothing is compiled.
            If GetDocumentControllerFromDocument(CType(CType(CType(e.Link.FromPort, IPort).Block, Shape).Document, Gpl.Model.IDocument)) IsNot Nothing Then
                If GetDocumentControllerFromDocument(CType(CType(CType(e.Link.ToPort, IPort).Block, Shape).Document, Gpl.Model.IDocument)) IsNot Nothing Then
                    If Not InUpdate Then
                        Application.BackgroundCompiler.CompileProject()
                    Else
                        m_BackgroundCompilationRequired = True
                    End If
                End If
            End If
        End Sub

        Private Sub m_Project_LinkRemoved(ByVal sender As Object, ByVal e As LinkRemovedEventArgs)
            ' Same rule as for created links: both ends must be in documents with controllers.
            If GetDocumentControllerFromDocument(CType(CType(CType(e.Link.FromPort, IPort).Block, Shape).Document, Gpl.Model.IDocument)) IsNot Nothing Then
                If GetDocumentControllerFromDocument(CType(CType(CType(e.Link.ToPort, IPort).Block, Shape).Document, Gpl.Model.IDocument)) IsNot Nothing Then
                    If Not InUpdate Then
                        Application.BackgroundCompiler.CompileProject()
                    Else
                        m_BackgroundCompilationRequired = True
                    End If
                End If
            End If
        End Sub

        Private Sub m_Project_ProjectChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.Application.RefreshMainFormText()
        End Sub

        Private Sub m_Project_PropertyChanged(ByVal sender As Object, ByVal e As Gpl.Model.PropertyChangedEventArgs)
            ' Only the project's Name changes the main window text; other property changes are
            ' ignored here.
            If e.PropertyName = "Name" Then
                Me.Application.RefreshMainFormText()
            End If
        End Sub

        ''' <summary>
        ''' These two methods forward batch updates to each controller and do not touch the
        ''' project-level counter below.
        ''' </summary>
        Public Sub BeginBatchUpdateOnAllDocuments()
            For Each documentController As DocumentController In Me.Documents
                documentController.BeginBatchUpdate()
            Next
        End Sub

        Public Sub FinishBatchUpdateOnAllDocuments()
            For Each documentController As DocumentController In Me.Documents
                documentController.FinishBatchUpdate()
            Next
        End Sub

        Public Sub BeginBatchUpdate()
            ' Only the outermost call raises ProjectBatchUpdateStarted; two nested calls take the
            ' count to 1 and then 2 and raise it once.
            m_BatchUpdatesCount += 1
            If (m_BatchUpdatesCount = 1) Then OnProjectBatchUpdateStarted(EventArgs.Empty)
        End Sub

        Public Sub FinishBatchUpdate()
            m_BatchUpdatesCount -= 1
            ' Example: Begin, Begin, Finish leaves 1 and does nothing; the next Finish reaches 0,
            ' runs any deferred compile once and raises the event. An unmatched extra Finish is
            ' clamped to 0 and again raises the finished event.
            If m_BatchUpdatesCount <= 0 Then
                m_BatchUpdatesCount = 0

                ' The deferred compile runs before listeners hear that the batch finished.
                If m_BackgroundCompilationRequired Then
                    Application.BackgroundCompiler.CompileProject()
                    m_BackgroundCompilationRequired = False
                End If

                OnProjectBatchUpdateFinished(EventArgs.Empty)
            End If
        End Sub

        Public Sub DeleteSelectedObjects()
            ' Deletion only happens when the active controller implements ISelectableObjects; with
            ' no active document nothing happens.
            If TypeOf ActiveDocument Is ISelectableObjects Then CType(ActiveDocument, ISelectableObjects).DeleteSelectedObjects()
        End Sub

        Public Function GetDocumentControllerFromDocument(ByVal document As Gpl.Model.IDocument) As DocumentController
            Return GetDocumentControllerFromDocument(document, False)
        End Function

        Public Function GetDocumentControllerFromDocument(ByVal document As Gpl.Model.IDocument, ByVal create As Boolean) As DocumentController
            ' A Nothing document returns Nothing without scanning the list or creating a
            ' controller.
            If document Is Nothing Then Return Nothing

            For Each contoller As DocumentController In m_Documents
                ' The first controller whose document is the same reference wins.
                If contoller.Document Is document Then Return contoller
            Next

            If create Then
                Return DirectCast(AddDocumentController(document), DocumentController)
            End If

            Return Nothing
        End Function

        Private Function AddDocumentController(ByVal fromDocument As Gpl.Model.IDocument) As Object
            Dim documentController As DocumentController = Nothing
            ' Documents of another project are refused, and so are documents with no registered
            ' document support; both cases return Nothing.
            If fromDocument Is Nothing OrElse fromDocument.Project IsNot Me.Project Then Return Nothing
            Dim documentSupport As IDocumentSupport = Application.DocumentSupportManager.GetDocumentSupport(fromDocument)
            ' The controller type comes from the document support and is built by reflection with
            ' (application, document), so it needs a matching public constructor and must derive
            ' from DocumentController for the cast to succeed.
            If documentSupport IsNot Nothing Then documentController = DirectCast(Activator.CreateInstance(documentSupport.ControllerType, New Object() {m_Application, fromDocument}), DocumentController)
            If documentController IsNot Nothing Then
                ' The controller joins the list before the event, so handlers and the activation
                ' in OnDocumentAdded can find it through the lookup.
                Documents.Add(documentController)
                OnDocumentAdded(New DocumentControllerEventArgs(documentController))
            End If
            Return documentController
        End Function

        ''' <summary>
        ''' The active controller wins when its view contains the point; otherwise the last match in
        ''' list order is returned. With overlapping views A then B, A is returned if it is active
        ''' and B if neither is.
        ''' </summary>
        Public Function GetDocumentControllerFromPoint(ByVal screenPoint As System.Drawing.Point) As DocumentController
            Dim result As DocumentController = Nothing

            For Each document As DocumentController In Documents
                If document.View IsNot Nothing AndAlso document.View.ContainsPoint(screenPoint) Then
                    If ActiveDocument Is document Then
                        Return document
                    Else
                        result = document
                    End If
                End If
            Next

            Return result
        End Function
#End Region

#Region " Events "

        ''' <summary>
        ''' Raised after the active field changes and before the new controller's Activate runs.
        ''' </summary>
        Public Event ActiveDocumentChanged(ByVal sender As Object, ByVal e As EventArgs)

        Public Event DocumentAdded(ByVal sender As Object, ByVal e As DocumentControllerEventArgs)

        ''' <summary>
        ''' Raised once for each removed controller, before the tabs showing its view are closed.
        ''' </summary>
        Public Event DocumentRemoved(ByVal sender As Object, ByVal e As DocumentControllerEventArgs)

        Public Event ProjectBatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' Raised when the outermost batch finishes, after any deferred compile.
        ''' </summary>
        Public Event ProjectBatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)

#End Region

    End Class

End Namespace
