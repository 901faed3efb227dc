' Registers the Configuration Assistant Sheet document kind with the host by implementing
' IDocumentSupport. It reports the document and controller types, the add-command name and
' caption, an icon and no shortcut, and it creates new sheets on request. The host should ask
' CanCreateNewDocument, which only checks that a project manager exists, before calling
' CreateNewDocument, which appends a fresh DefaultLayoutDocument to the open project's document
' list.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.Documents
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace Documents

    Public Class LayoutDocumentSupport
        Implements IDocumentSupport

        ''' <summary>
        ''' Public so other code can reuse the same caption that AddCommandText reports.
        ''' </summary>
        Public Const CommandText As String = "Configuration Assistant Sheet"

        Public ReadOnly Property DocumentType As Type _
            Implements IDocumentSupport.DocumentType
            Get
                Return GetType(DefaultLayoutDocument)
            End Get
        End Property

        Public ReadOnly Property ControllerType As Type _
            Implements IDocumentSupport.ControllerType
            Get
                Return GetType(Views.DefaultLayoutDocumentController)
            End Get
        End Property

        Public ReadOnly Property AllowCreation As Boolean _
            Implements IDocumentSupport.AllowCreation
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property AddCommandName As String _
            Implements IDocumentSupport.AddCommandName
            Get
                Return "DocumentSupport_NewLayoutDocument"
            End Get
        End Property

        Public ReadOnly Property AddCommandText As String _
            Implements IDocumentSupport.AddCommandText
            Get
                Return CommandText
            End Get
        End Property

        Public ReadOnly Property Icon As Image _
            Implements IDocumentSupport.Icon
            Get
                Return GplApplication.GetApplicationImage("LayoutDocument")
            End Get
        End Property

        Public ReadOnly Property CreationShortcut As Shortcut _
            Implements IDocumentSupport.CreationShortcut
            Get
                ' Shortcut is an enum, so Nothing yields its zero value, Shortcut.None, and no
                ' keyboard shortcut creates this document.
                Return Nothing
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub CreateNewDocument(application As GplApplication) _
            Implements IDocumentSupport.CreateNewDocument
            ' Relies on CanCreateNewDocument having returned True, because ProjectManager is
            ' dereferenced here; each new sheet starts with the same fixed name.
            application.ProjectManager.Project.Documents.Add(
                        New DefaultLayoutDocument("New Configuration Assistant Sheet"))
        End Sub

        Public Function CanCreateNewDocument(application As GplApplication) As Boolean _
            Implements IDocumentSupport.CanCreateNewDocument
            Return Not (application.ProjectManager Is Nothing)
        End Function
    End Class

End Namespace
