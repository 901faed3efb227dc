' Hosts the wizard. On load it stores one shared WizardData in the wizard manager and adds the
' five pages, from selection to the final results page, and it keeps the form from closing while
' the wizard is still running.
Imports System.Windows.Forms
Imports Braretix.Win.Wizard
Imports Braretix.Gpl.Conversion

Partial Public Class LexiconTranslationWizard

    ''' <summary>
    ''' Gets or sets the help keyword
    ''' </summary>
    Public Property HelpKeyword() As String
        Get
            ' The keyword is kept on HelpProvider1 against the form itself rather than in a field.
            Return Me.HelpProvider1.GetHelpKeyword(Me)
        End Get
        Set(ByVal value As String)
            Me.HelpProvider1.SetHelpKeyword(Me, value)
        End Set
    End Property

    ''' <summary>
    ''' Extensions are stored without a leading dot. Several names share a value, such as both gfx
    ''' constants and both dg5 constants.
    ''' </summary>
    Public Const GfxLexiconExtension As String = "gfx"
    Public Const Dg5Extension As String = "dg5"
    Public Const JSonExtension As String = "json"
    Public Const Dg5ZipExtension As String = "zip"
    Public Const ExcelLexiconExtension As String = "xlsx"
    Public Const GfxExtension As String = "gfx"
    Public Const DG5ProjectExtension As String = "dg5"
    Public Const JSonProjectExtension As String = "json"
    Public Const SnippetFileExtension As String = "sptx"

    Private m_SelectionPage As FirstScreenPage
    Private m_LastScreenPage As LastScreenPage
    Private m_GenerateLexiconFilesPage As SelectProjectFilesPage
    Private m_SelectLexiconToProjectPage As SelectLexiconFilesPage
    Private m_ProgressPage As ProgressPage
    Private m_Closing As Boolean

    ''' <summary>
    ''' Closing asks the wizard to cancel and keeps the form open if the wizard has still not
    ''' stopped. m_Closing lets a Close that is reached again while this handler runs, such as from
    ''' the AfterClose or Disposed handlers, pass through unchecked. Finally clears the flag even if
    ''' Cancel throws.
    ''' </summary>
    Private Sub Synchronization_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not m_Closing Then
            'Cancel the wizard
            m_Closing = True
            Try
                If Not Me.wmSynchronization.Stopped Then
                    Me.wmSynchronization.Cancel()
                End If
                e.Cancel = Not Me.wmSynchronization.Stopped
            Finally
                m_Closing = False
            End Try
        End If
    End Sub

    Private Sub Synchronization_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = "EC-Lexicon Tool-Microsoft HTML Help.chm"

        Dim data As New wizarddata
        ' The data is set before any page is added, so pages such as LastScreenPage find it
        ' through GetData.
        Me.wmSynchronization.SetData(Of wizarddata)(data)
        Me.wmSynchronization.Title = String.Empty

        Me.m_SelectionPage = New FirstScreenPage()
        Me.m_GenerateLexiconFilesPage = New SelectProjectFilesPage
        Me.m_SelectLexiconToProjectPage = New SelectLexiconFilesPage
        Me.m_ProgressPage = New ProgressPage
        Me.m_LastScreenPage = New LastScreenPage()

        ' Pages are added in this order: selection, project files, lexicon files, progress,
        ' results.
        Me.wmSynchronization.AddPage(Me.m_SelectionPage)
        Me.wmSynchronization.AddPage(Me.m_GenerateLexiconFilesPage)
        Me.wmSynchronization.AddPage(Me.m_SelectLexiconToProjectPage)
        Me.wmSynchronization.AddPage(Me.m_ProgressPage)
        Me.wmSynchronization.AddPage(Me.m_LastScreenPage)

    End Sub


    Private Sub WizardManager1_AfterClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles wmSynchronization.AfterClose
        Me.Close()
    End Sub

    Private Sub WizardManager1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles wmSynchronization.Disposed
        Me.Close()
    End Sub
End Class
