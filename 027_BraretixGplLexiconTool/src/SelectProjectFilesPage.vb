' Collects gfx and sptx project files and the name of an Excel lexicon file, and stores both in
' the shared WizardData. Files picked in a file dialog or found by a recursive folder scan go
' through RegisterFiles, which records them in ProjectFileInfos by name. LoadFilesToListView then
' shows them, with the list item and the file info each holding the other in Tag. The output
' folder and Excel name text boxes feed UpdateLexiconFile, which rebuilds LexiconFileInfo.
' TextBoxExcelFile.Tag holds the file name the user has agreed to overwrite, and CanChangePage
' compares against it before asking again.
Imports System.IO
Imports Braretix.Gpl.Conversion
Imports Braretix.Gpl.Conversion.Lexicon
Imports Braretix.Win.Wizard

Public Class SelectProjectFilesPage
    Implements IWizardPage

#Region "Private variables"

    Private m_Wizard As WizardManager
    Private m_HasBeenCancelled As Boolean

#End Region

#Region "IWizardPage implementation"

    Public ReadOnly Property CanBeShown As Boolean Implements IWizardPage.CanBeShown
        Get
            ' The page is skipped when translating a project or once the selection has been
            ' closed.
            Return Not Wizard.GetData(Of WizardData).IsTranslateProject AndAlso
                   Not Wizard.GetData(Of WizardData).SelectionClosed
        End Get
    End Property

    Public ReadOnly Property ControlToDisplay As Control Implements IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property MapDescription As String Implements IWizardPage.MapDescription
        Get
            Return "Select Files"
        End Get
    End Property

    Public ReadOnly Property PageDescription As String Implements IWizardPage.PageDescription
        Get
            Return "Select gfx file and Excel output file"
        End Get
    End Property

    Public ReadOnly Property PageImage As Image Implements IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Private m_PageMapIcon As Image
    Public Property PageMapIcon As Image Implements IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(value As Image)
            m_PageMapIcon = value
        End Set
    End Property

    Public Property Wizard As WizardManager Implements IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(value As WizardManager)
            m_Wizard = value
        End Set
    End Property

    Public Sub ShowPage() Implements IWizardPage.ShowPage
        ' Repaints the host form first. Loading values sets the text boxes, which fires their
        ' TextChanged handlers and updates WizardData before the buttons are rechecked.
        Me.FindForm.Update()

        ResetEnabilities()

        LoadValues()

        EnableButtons()
    End Sub

    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
        Return True
    End Function

    Public Function CanChangePage(direction As PageChangeDirection) As Boolean Implements IWizardPage.CanChangePage
        ' Validation runs only for a real page change made while this page is showing.
        If Not Me.Visible OrElse direction = PageChangeDirection.None Then
            Return True
        End If

        If Not IsGfxProjectFileNameAccepted() Then
            MessageBox.Show(Me, "Input file must be a valid project file.", "Validation", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' A Yes stores the current name in Tag, so later checks treat that existing file as
        ' confirmed. No and Cancel both keep the user on the page.
        If Not IsExcelFileNameAccepted() Then
            Dim choice = MessageBox.Show(Me, TextBoxExcelFile.Text + " already exists." + Environment.NewLine + "Do you want to replace it?", "Confirm Save As",
                                         MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
            If choice = DialogResult.Yes Then
                Me.TextBoxExcelFile.Tag = Me.TextBoxExcelFile.Text
                Return True
            End If

            Return False
        End If
        Return True
    End Function

#End Region

#Region "Private methods"

    Private Sub ResetEnabilities()
        LabelGfxFile.Visible = True
        ButtonBrowseProjectFiles.Visible = True
        ButtonRemove.Visible = True
        ListViewProjectFiles.Visible = True
    End Sub

    Private Sub EnableButtons()
        ' The page can be built and its text events raised before a wizard is attached.
        If Wizard Is Nothing Then
            Return
        End If

        ' Previous and Cancel are always unblocked. Next is unblocked only when an Excel name is
        ' typed and at least one project file is listed.
        Dim canMove = Not String.IsNullOrEmpty(TextBoxExcelFile.Text) AndAlso Not ListViewProjectFiles.Items.Count <= 0
        Wizard.UnblockControlButtons(ControlButtons.Previous Or ControlButtons.Cancel Or If(canMove, ControlButtons.Next, ControlButtons.None))
    End Sub

    Private Function IsExcelFileNameAccepted() As Boolean
        If String.IsNullOrEmpty(TextBoxExcelFile.Text) Then
            Return False
        End If

        ' An existing target file is accepted only if its name equals the confirmed name in Tag.
        ' For example, Tag "Lex.xlsx" with text "Lex.xlsx" passes, but changing the text to an
        ' existing "Old.xlsx" fails until the user confirms again.
        If File.Exists(Path.Combine(TextBoxOutputFileDirectory.Text, TextBoxExcelFile.Text)) AndAlso
           Not TextBoxExcelFile.Text.Equals(TextBoxExcelFile.Tag) Then
            Return False
        End If

        Return True
    End Function

    Private Function IsGfxProjectFileNameAccepted() As Boolean
        Return ListViewProjectFiles.Items.Count > 0
    End Function

    Private Sub LoadValues()
        If Wizard Is Nothing Then
            Return
        End If
        Dim data As WizardData = Wizard.GetData(Of WizardData)()
        ' Setting the folder text runs TextBoxOutputFileDirectory_TextChanged, which clears the
        ' confirmed name in Tag.
        TextBoxOutputFileDirectory.Text = data.GetOutputFolder()
        ' Assigning the name runs TextBox1_TextChanged, which rebuilds LexiconFileInfo from the
        ' folder and name just loaded.
        TextBoxExcelFile.Text = If(data.LexiconFileInfo Is Nothing, String.Empty, data.LexiconFileInfo.Name)
    End Sub

    Private Function RegisterFiles(files As String()) As FolderBasedOutputFileInfo()
        Dim fileInfos As New List(Of FolderBasedOutputFileInfo)()

        For Each f As String In files
            Dim fileinfo As FolderBasedOutputFileInfo = New FolderBasedOutputFileInfo(f)
            ' Files are keyed by Name, and a name already registered is skipped. Only newly added
            ' infos are returned, so the list view never gets the same name twice.
            If Not Wizard.GetData(Of WizardData).ProjectFileInfos.ContainsKey(fileinfo.Name) Then
                Wizard.GetData(Of WizardData).ProjectFileInfos.Item(fileinfo.Name) = fileinfo
                fileInfos.Add(fileinfo)
            End If
        Next

        Return fileInfos.ToArray()
    End Function

    Private Function GetProjectFile(filename As String) As String
        Dim projectFilename = filename
        ' baseName is the directory plus the file name without its extension. The extension is
        ' lowercased, so "A.DG5" becomes "A.dg5". An unknown extension returns the input
        ' unchanged.
        Dim baseName As String = Path.Combine(Path.GetDirectoryName(filename), $"{Path.GetFileNameWithoutExtension(filename)}")
        Dim ext = Path.GetExtension(filename).Trim(".").ToLower()
        Select Case ext
            Case "dg5"
                projectFilename = $"{baseName}.{"dg5"}"
            Case "json"
                projectFilename = $"{baseName}.{"json"}"
            Case "gfx"
                ' "C:\p\ALexiconized.gfx" becomes "C:\p\ATranslated.gfx", and "C:\p\A.gfx" becomes
                ' "C:\p\ATranslated.gfx" as well.
                baseName = If(baseName.Contains("Lexiconized"), baseName.Replace("Lexiconized", "Translated"), baseName + "Translated")
                projectFilename = $"{baseName}.{"gfx"}"
            Case "zip"
                projectFilename = $"{baseName}.{"zip"}"
        End Select
        Return projectFilename
    End Function


    Private Sub LoadFilesToListView(files As FolderBasedOutputFileInfo())
        For Each fileInfo In files
            ' The first column is the 1-based position at the time the item is added. Removing
            ' items later does not renumber the remaining rows.
            Dim lvItem = New ListViewItem(New String() {ListViewProjectFiles.Items.Count + 1, fileInfo.DisplayName, fileInfo.Extension, fileInfo.Path})
            ' The two-way link lets ButtonRemove_Click find the file info from a selected row.
            lvItem.Tag = fileInfo
            fileInfo.Tag = lvItem
            Me.ListViewProjectFiles.Items.Add(lvItem)
        Next
    End Sub

    Private Function GetReferenceFileNames() As List(Of String)
        Dim referenceFilenames As New List(Of String)
        ' Output file names are gathered in the dictionary's enumeration order.
        For Each fileinfo In Wizard.GetData(Of WizardData)().ProjectFileInfos.Values
            referenceFilenames.Add(fileinfo.OutputFileName)
        Next
        Return referenceFilenames
    End Function

    Private Function GetOutputFileName(filename As String, baseDirectory As String, extension As String) As String
        ' The name gets a counter suffix until no file with it exists. For "Doc.gfx", folder D and
        ' "xlsx", it tries D\DocLexicon.xlsx, then D\DocLexicon1.xlsx, and so on. It returns only
        ' the file name, without the folder.
        Dim outputFilenameBody As String = Path.GetFileNameWithoutExtension(filename) + "Lexicon"
        Dim temporaryBase As String = Path.Combine(baseDirectory, outputFilenameBody)
        Dim count As Integer = 0
        Do While File.Exists($"{temporaryBase}{If(count > 0, count, "")}.{extension}")
            count += 1
        Loop
        Return $"{outputFilenameBody}{If(count > 0, count, "")}.{extension}"
    End Function

#End Region

#Region "Control event handlers"

    ''' <summary>
    ''' Each edit of the name rebuilds LexiconFileInfo and rechecks whether Next is allowed.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBoxExcelFile.TextChanged
        UpdateLexiconFile()

        EnableButtons()
    End Sub

    Private Sub UpdateLexiconFile()
        If Not String.IsNullOrEmpty(TextBoxExcelFile.Text) Then
            ' An empty name leaves the previous LexiconFileInfo in place instead of clearing it.
            Wizard.GetData(Of WizardData).LexiconFileInfo = New LexiconExcelFileInfo(Path.Combine(TextBoxOutputFileDirectory.Text, TextBoxExcelFile.Text), 2)
        End If
    End Sub

    Private Sub ButtonBrowseProjectFiles_Click(sender As Object, e As EventArgs) Handles ButtonBrowseProjectFiles.Click
        Using dlg As New OpenFileDialog()
            dlg.CheckFileExists = True
            dlg.Filter = $"Gfx Project File (*.{"gfx"}); Snippet File (*.{"sptx"})|*.{"gfx"};*.{"sptx"}"
            dlg.Multiselect = True
            dlg.CheckPathExists = True
            If dlg.ShowDialog() = DialogResult.OK Then
                If String.IsNullOrEmpty(TextBoxOutputFileDirectory.Text) Then
                    ' With no output folder set yet, it defaults to an "Outputs" subfolder beside
                    ' the first chosen file. Setting the text also stores that folder in
                    ' WizardData through its TextChanged handler.
                    TextBoxOutputFileDirectory.Text = Path.Combine(Path.GetDirectoryName(dlg.FileNames(0)), "Outputs")
                End If
                LoadFilesToListView(RegisterFiles(dlg.FileNames))

                EnableButtons()
            End If
        End Using
    End Sub

    Private Sub ButtonRemove_Click(sender As Object, e As EventArgs) Handles ButtonRemove.Click
        ' The selection is copied first because removing rows while looping over SelectedItems
        ' would change that collection during the loop.
        Dim selectedItems = New List(Of ListViewItem)
        For Each elt In Me.ListViewProjectFiles.SelectedItems
            selectedItems.Add(elt)
        Next
        For Each lvItem In selectedItems
            ' Tag holds the FolderBasedOutputFileInfo set in LoadFilesToListView. It is removed
            ' from WizardData by the same Name key that RegisterFiles used.
            Dim fi = CType(lvItem.Tag, Global.Braretix.Gpl.Conversion.Lexicon.FileInfo)
            Me.ListViewProjectFiles.Items.Remove(lvItem)
            Me.Wizard.GetData(Of WizardData).ProjectFileInfos.Remove(fi.Name)
        Next
        ListViewProjectFiles.SelectedItems.Clear()

        EnableButtons()
    End Sub

    Private Sub ButtonBrowseFolders_Click(sender As Object, e As EventArgs) Handles ButtonBrowseFolders.Click
        Using dlg As FolderBrowserDialog = New FolderBrowserDialog()
            dlg.Description = "Selects a folder to include all the files in it and subfolders recursively"
            ' The browser starts at the current output folder.
            dlg.SelectedPath = Me.Wizard.GetData(Of WizardData).GetOutputFolder()
            If dlg.ShowDialog() = DialogResult.OK Then
                AddAllFiles(dlg.SelectedPath)
            End If
        End Using
        EnableButtons()
    End Sub

    Private Sub AddAllFiles(folder As String)
        Dim files As List(Of String) = New List(Of String)()
        ' Every file under the folder and its subfolders is scanned. Extensions are lowercased, so
        ' ".GFX" and ".Sptx" both match.
        For Each p As String In Directory.GetFiles(folder, "*.*", SearchOption.AllDirectories)
            Dim ext = Path.GetExtension(p).Trim(".").ToLower()
            Select Case ext
                Case "gfx".ToLower(),
             "sptx".ToLower()
                    files.Add(p)
            End Select
        Next
        Me.LoadFilesToListView(Me.RegisterFiles(files.ToArray()))
    End Sub

    Private Sub ButtonSaveFileNameSelection_Click(sender As Object, e As EventArgs) Handles ButtonSaveFileNameSelection.Click
        BrowseToSaveExcelFile()
    End Sub

    Private Sub BrowseToSaveExcelFile()
        Using dlg As New SaveFileDialog()
            ' The dialog asks about overwriting, so a name chosen here counts as already
            ' confirmed.
            dlg.OverwritePrompt = True
            dlg.CreatePrompt = False
            dlg.FileName = Path.Combine(TextBoxOutputFileDirectory.Text, TextBoxExcelFile.Text)
            dlg.Filter = $"Lexicon Excel(*.{"xlsx"})|*.{"xlsx"}"
            ' InitialDirectory is set only when the proposed file already exists.
            If Not String.IsNullOrEmpty(dlg.FileName) AndAlso File.Exists(dlg.FileName) Then
                dlg.InitialDirectory = Path.GetDirectoryName(dlg.FileName)
            End If
            Dim result As DialogResult = dlg.ShowDialog()
            If (result = DialogResult.OK) Then
                TextBoxOutputFileDirectory.Text = Path.GetDirectoryName(dlg.FileName)
                ' Tag must be set after the folder text, because the folder change above clears
                ' Tag in its handler. This marks the chosen name as confirmed before the name text
                ' is set.
                TextBoxExcelFile.Tag = Path.GetFileName(dlg.FileName)
                TextBoxExcelFile.Text = CStr(TextBoxExcelFile.Tag)
                EnableButtons()
            End If
        End Using
    End Sub


    Private Sub TextBoxOutputFileDirectory_TextChanged(sender As Object, e As EventArgs) Handles TextBoxOutputFileDirectory.TextChanged
        Me.Wizard.GetData(Of WizardData)().SetOutputFolder(Me.TextBoxOutputFileDirectory.Text)
        ' Changing the folder drops the confirmation, since the same name in another folder is a
        ' different file.
        Me.TextBoxExcelFile.Tag = String.Empty
        If String.IsNullOrEmpty(Me.TextBoxOutputFileDirectory.Text) Then
            ' An emptied folder box is refilled from WizardData. This runs the handler again with
            ' the restored value.
            Me.TextBoxOutputFileDirectory.Text = Me.Wizard.GetData(Of WizardData)().GetOutputFolder()
        End If
        ' Keeps LexiconFileInfo pointing at the new folder combined with the current name.
        UpdateLexiconFile()
    End Sub

    Private Sub ButtonOutputFolderBrowse_Click(sender As Object, e As EventArgs) Handles ButtonOutputFolderBrowse.Click
        Using dlg As FolderBrowserDialog = New FolderBrowserDialog()
            ' The browser opens at the folder currently in the text box.
            dlg.SelectedPath = Me.TextBoxOutputFileDirectory.Text
            If dlg.ShowDialog() = DialogResult.OK Then
                TextBoxOutputFileDirectory.Text = dlg.SelectedPath
                TextBoxExcelFile.Tag = String.Empty
                EnableButtons()
            End If
        End Using
    End Sub

#End Region

End Class
