Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars


Namespace Documents
''' <summary>
''' Defines the methods required to add a document support to the Gpl application
''' </summary>
Public Interface IDocumentSupport
    ''' <summary>
    ''' Document and controller types are given as Type values, so a mismatch only shows up at run
    ''' time.
    ''' </summary>
    ReadOnly Property DocumentType As Type
    ReadOnly Property ControllerType As Type
    ReadOnly Property AllowCreation As Boolean
    ReadOnly Property AddCommandName As String
    ReadOnly Property AddCommandText As String
    ReadOnly Property Icon As Image
    ReadOnly Property CreationShortcut As Shortcut
    ''' <summary>
    ''' Callers can ask CanCreateNewDocument before creating.
    ''' </summary>
    Sub CreateNewDocument(ByVal application As GplApplication)
    Function CanCreateNewDocument(ByVal application As GplApplication) As Boolean
End Interface
End Namespace
