' Wizard page that collects a lexicon Excel workbook, a set of project files and an output folder,
' and stores them in the WizardData shared through the WizardManager. The ProjectFileInfos
' dictionary, keyed by input file name, is the record, and the list view is rebuilt from it each
' time the page is shown. Each list item and its FolderBasedOutputFileInfo point at each other
' through their Tag properties. Browse handlers send new paths through RegisterFiles, which gives
' each one a unique output name, and then through LoadFilesToListView. Text-change handlers write
' the lexicon file and output folder into WizardData straight away, while CanChangePage checks
' everything only when moving forward.
Imports System.IO
Imports Braretix.Win.Wizard
Imports Braretix.Gpl.Conversion

Public Class SelectLexiconFilesPage
    Implements IWizardPage

    ''' <summary>
    ''' Set through the Wizard property; most handlers below read it without a null check, so it
    ''' must be assigned before the page is used.
    ''' </summary>
    Private m_Wizard As WizardManager
    Private m_HasBeenCancelled As Boolean
    Private m_PageMapIcon As Image
    Private m_UnblockButtons As Boolean


    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property CanBeShown() As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanBeShown
        Get
            ' The page is offered only for translate projects, and only while the selection step
            ' has not been closed.
            Return Wizard.GetData(Of WizardData)().IsTranslateProject AndAlso Not Wizard.GetData(Of WizardData)().SelectionClosed
        End Get
    End Property

    Public ReadOnly Property ControlToDisplay() As Control Implements Braretix.Win.Wizard.IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property MapDescription() As String Implements Braretix.Win.Wizard.IWizardPage.MapDescription
        Get
            Return "Select Files"
        End Get
    End Property

    Public ReadOnly Property PageDescription() As String Implements Braretix.Win.Wizard.IWizardPage.PageDescription
        Get
            Return "Select lexicon Excel file, gfx and/or DG5 project files"
        End Get
    End Property

    Public ReadOnly Property PageImage() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    Public Property PageMapIcon() As System.Drawing.Image Implements Braretix.Win.Wizard.IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(ByVal value As System.Drawing.Image)
            m_PageMapIcon = value
        End Set
    End Property

    Public Property Wizard() As Braretix.Win.Wizard.WizardManager Implements Braretix.Win.Wizard.IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(ByVal value As Braretix.Win.Wizard.WizardManager)
            m_Wizard = value
        End Set
    End Property
    Public Sub ShowPage() Implements IWizardPage.ShowPage
        ' Order matters: visibility is reset, then stored values are loaded (which can fire the
        ' text-change handlers), and only then are the Next button and the selection-dependent
        ' buttons recalculated.
        ResetEnability()
        LoadValues()
        EnableButtons()
        ButtonEdit.Enabled = ListViewProjectFiles.SelectedItems.Count = 1
        ButtonRemove.Enabled = ListViewProjectFiles.SelectedItems.Count > 0

        ' Repaints the host form at once so the new state is visible.
        Me.FindForm.Update()
    End Sub

    Public Function CanCancel() As Boolean Implements IWizardPage.CanCancel
        Return True
    End Function

    Public Function CanChangePage(ByVal direction As PageChangeDirection) As Boolean Implements Braretix.Win.Wizard.IWizardPage.CanChangePage
        ' Going back, or leaving while the page is hidden, skips all validation.
        If direction = PageChangeDirection.Backward OrElse Not Me.Visible Then Return True

        For Each item As ListViewItem In ListViewProjectFiles.Items
            Dim outputInfo As Conversion.Lexicon.FolderBasedOutputFileInfo = CType(item.Tag, Conversion.Lexicon.FolderBasedOutputFileInfo)
            If File.Exists(outputInfo.OutputFileName) AndAlso Not outputInfo.OutputFileOverrides Then
                ' Any answer other than Yes, including Cancel, keeps the wizard on this page.
                If MessageBox.Show(Me, String.Format(String.Format("The output file '{0}' already exists.{1}Do you want to replace it?", outputInfo.OutputFileName, Environment.NewLine)), "Confirm Save As", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.Yes Then
                    Return False
                Else
                    ' Remembering the consent means the same file is not asked about again on a
                    ' later attempt.
                    outputInfo.OutputFileOverrides = True
                End If
            End If
        Next

        If Not IO.File.Exists(TextBoxLexiconExcelFile.Text) Then
            MessageBox.Show(Me, "Input file must be a valid Lexicon Excel file.", "Validation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Columns are re-read only when the combo is empty or has no selection, so a column the
        ' user already picked is kept.
        If ComboBoxExcelColumns.Items.Count = 0 OrElse ComboBoxExcelColumns.SelectedItem Is Nothing Then
            Dim excelcols As Dictionary(Of Integer, String)
            Try
                excelcols = GetExcelColumns(TextBoxLexiconExcelFile.Text)
            Catch ex As Exception
                ' A specific HRESULT selects the "file in use" wording; every other failure gets
                ' the "not a valid lexicon file" message.
                If -2147024864 = System.Runtime.InteropServices.Marshal.GetHRForException(ex) Then
                    MessageBox.Show(Me, TextBoxLexiconExcelFile.Text & " has no access. Are you sure that it is not in use?", "Validation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show(Me, TextBoxLexiconExcelFile.Text & " may not be a valid lexicon Excel file, can you validate this?", "Validation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Return False
            End Try
            ComboBoxExcelColumns.Items.Clear()
            ' Runs before the Nothing check; FillLexiconColumns ignores Nothing, and with exactly
            ' one column it auto-selects it.
            FillLexiconColumns(excelcols)
            If excelcols Is Nothing Then Return False
            Select Case excelcols.Count
                Case 0
                    MessageBox.Show(Me, TextBoxLexiconExcelFile.Text & " may not be a valid lexicon Excel file, can you validate this?", "Validation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Case 1
                ' With several columns the auto-selection is cleared so the user must choose one;
                ' zero or several columns block the page change below.
                Case Else
                    ComboBoxExcelColumns.SelectedItem = Nothing
                    MessageBox.Show(Me, "Can you select an item in the Lexicon groups (columns) list, please?", "Selection", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Select
            If excelcols.Count <> 1 Then Return False
        End If
        If Not Directory.Exists(TextBoxOutputFileDirectory.Text) Then
            Try
                ' A missing output folder is created here, so a later step can rely on it
                ' existing.
                Directory.CreateDirectory(TextBoxOutputFileDirectory.Text)
            Catch ex As Exception
                MessageBox.Show(Me, String.Format("Failed to validate the output folder path '{0}'.", TextBoxOutputFileDirectory.Text), "Validation", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End If
        Return True
    End Function

    Private Sub EnableButtons()
        If Wizard Is Nothing Then
            Return
        End If
        Dim hasValidFiles As Boolean = Wizard.GetData(Of WizardData)().IsLexiconFileInfoValid()
        If Wizard.GetData(Of WizardData)().IsTranslateProject Then
            ' In translate mode either a gfx or a DG5 project file is enough alongside a valid
            ' lexicon; otherwise gfx project files are required.
            hasValidFiles = hasValidFiles And (Wizard.GetData(Of WizardData)().IsGfxProjectFileInfoValid() Or Wizard.GetData(Of WizardData)().IsDG5ProjectFileInfoValid())
        Else
            hasValidFiles = hasValidFiles And Wizard.GetData(Of WizardData)().IsGfxProjectFileInfoValid()
        End If
        ' Previous and Cancel are always unblocked, and Next only when the files check passes.
        Wizard.UnblockControlButtons(ControlButtons.Previous Or ControlButtons.Cancel Or If(hasValidFiles, ControlButtons.Next, ControlButtons.None))
    End Sub

    Private Sub ResetEnability()
        If Wizard Is Nothing Then
            Return
        End If
        ' Makes the project file list, its browse button and its label visible again.
        ListViewProjectFiles.Visible = True
        ButtonBrowseProjectFiles.Visible = True
        LabelProjectFiles.Visible = True
    End Sub


    Private Sub ButtonBrowseProjectFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBrowseProjectFiles.Click
        Using dialog As New OpenFileDialog
            dialog.Multiselect = True
            ' Starts the dialog in the folder of the first registered project file, if one exists
            ' on disk.
            Dim initialFileName As String = If(Wizard.GetData(Of WizardData)().ProjectFileInfos.Count > 0, Wizard.GetData(Of WizardData)().ProjectFileInfos.Keys(0), String.Empty)
            dialog.Filter = String.Format("Project Files (*.{0},*.{2},*.{3}, *.{4}); Zip Files (*.{1})|*.{0};*.{1};*.{2}; *.{3};*.{4}", "dg5", "zip", "gfx", "json", "sptx")
            If Not String.IsNullOrEmpty(initialFileName) AndAlso IO.File.Exists(initialFileName) Then
                dialog.InitialDirectory = IO.Path.GetDirectoryName(initialFileName)
            End If
            If dialog.ShowDialog = DialogResult.OK Then
                If String.IsNullOrEmpty(TextBoxOutputFileDirectory.Text) Then
                    ' A default "Outputs" folder beside the first chosen file is set before
                    ' RegisterFiles, because RegisterFiles builds output names from this text box.
                    TextBoxOutputFileDirectory.Text = IO.Path.Combine(IO.Path.GetDirectoryName(dialog.FileNames(0)), "Outputs")
                End If
                ' Only files that were newly registered come back from RegisterFiles, so
                ' duplicates are not added to the list a second time.
                LoadFilesToListView(RegisterFiles(dialog.FileNames, String.Empty))
                EnableButtons()
                Return
            End If
        End Using
    End Sub

    Private Sub ButtonBrowseLexiconFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseLexiconFile.Click
        Using dialog As New OpenFileDialog
            dialog.Filter = String.Format("Lexicon Excel File (*.{0})|*.{0}", "xlsx")
            dialog.FileName = TextBoxLexiconExcelFile.Text
            If Not String.IsNullOrEmpty(dialog.FileName) AndAlso IO.File.Exists(dialog.FileName) Then
                dialog.InitialDirectory = IO.Path.GetDirectoryName(dialog.FileName)
            End If
            If dialog.ShowDialog = DialogResult.OK Then
                ' Clearing first makes TextChanged fire even when the same file is picked again,
                ' so its columns are reloaded.
                TextBoxLexiconExcelFile.Text = String.Empty
                TextBoxLexiconExcelFile.Text = dialog.FileName
                Return
            End If
        End Using
    End Sub

    Private Sub UpdateLexiconExcelFile(ByVal filePath As String, ByVal columnNumber As Integer)
        ' A path that does not exist leaves the previous LexiconFileInfo in place.
        If IO.File.Exists(filePath) Then
            Wizard.GetData(Of WizardData)().LexiconFileInfo = New Conversion.Lexicon.LexiconExcelFileInfo(filePath, columnNumber)
        End If
    End Sub

    Private Sub LoadValues()
        If Wizard Is Nothing Then
            Return
        End If
        With Wizard.GetData(Of WizardData)()
            ' Assigning the text fires TextChanged when the value differs, which rebuilds
            ' LexiconFileInfo and the column list.
            TextBoxLexiconExcelFile.Text = If(.LexiconFileInfo Is Nothing, String.Empty, CType(.LexiconFileInfo, Conversion.Lexicon.FileInfo).Name)
            ' The list is cleared first because LoadFilesToListView numbers rows from the current
            ' item count.
            ListViewProjectFiles.Items.Clear()
            LoadFilesToListView(.ProjectFileInfos.Values.ToArray)
        End With
        TextBoxOutputFileDirectory.Text = Wizard.GetData(Of WizardData)().GetOutputFolder
    End Sub

    ''' <summary>
    ''' Returns the output base name with a numeric suffix, if one is needed, that clashes neither
    ''' with reserved output names nor with files already in the folder.
    ''' </summary>
    Private Function GetOutputFileDisplayName(ByVal fileName As String, ByVal folderPath As String, ByVal referenceFileNames As List(Of String)) As String
        Dim info As New Conversion.Lexicon.FileInfo(fileName)
        Dim fullName As String = Path.Combine(folderPath, info.DisplayName)
        Dim ext As String = info.Extension
        Dim index As Integer = 0


        'Looks for one that does not exists
        While referenceFileNames.Contains(String.Format(String.Format("{0}{1}.{2}", fullName, If(index > 0, index, ""), ext)))
            index += 1
        End While

        If Directory.Exists(folderPath) Then
            'Look for a file that does not exists in the current filesystem
            While (File.Exists(String.Format(String.Format("{0}{1}.{2}", fullName, If(index > 0, index, ""), ext))))
                index += 1
            End While
        End If

        'success
        Return String.Format(String.Format("{0}{1}", info.DisplayName, If(index > 0, index, "")))
    End Function

    Private Sub LoadFilesToListView(ByVal files As Braretix.Gpl.Conversion.Lexicon.FileInfo())
        For Each info As Conversion.Lexicon.FileInfo In files
            ' Entries that are not folder-based output infos are skipped and never shown.
            If TypeOf info Is Conversion.Lexicon.FolderBasedOutputFileInfo Then
                ' The first column is a 1-based row number taken from the current item count.
                Dim lvi As New ListViewItem(New String() {ListViewProjectFiles.Items.Count + 1, info.DisplayName, info.Extension, info.Path, CType(info, Conversion.Lexicon.FolderBasedOutputFileInfo).OutputFileDisplayName})
                lvi.Tag = info
                ' The two-way link lets the edit and remove handlers go from a row to its info,
                ' and the info back to its row.
                CType(info, Conversion.Lexicon.FolderBasedOutputFileInfo).Tag = lvi
                ListViewProjectFiles.Items.Add(lvi)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Entries are created only for translate projects; otherwise the result is empty.
    ''' </summary>
    Private Function RegisterFiles(ByVal files As String(), ByVal inputBasePath As String) As Braretix.Gpl.Conversion.Lexicon.FolderBasedOutputFileInfo()
        Dim filesAdded As New List(Of Conversion.Lexicon.FolderBasedOutputFileInfo)
        Dim referenceFileNames As List(Of String) = GetReferenceFileNames()

        If Wizard.GetData(Of WizardData)().IsTranslateProject Then
            For Each fileName As String In files
                ' inputBasePath is empty for individually picked files and is the chosen root
                ' folder when a whole folder is added.
                Dim outputinfo As New Conversion.Lexicon.FolderBasedOutputFileInfo(fileName, GetOutputFileDisplayName(fileName, TextBoxOutputFileDirectory.Text, referenceFileNames), TextBoxOutputFileDirectory.Text, inputBasePath)
                ' Reserving each new output name lets two inputs with the same base name in one
                ' batch receive "plan" and "plan1".
                referenceFileNames.Add(outputinfo.OutputFileName)
                filesAdded.Add(outputinfo)
            Next
        End If

        For Each info As Conversion.Lexicon.FolderBasedOutputFileInfo In filesAdded.ToArray
            ' A file whose input name is already registered is dropped from the result, keeping
            ' the dictionary and the list free of duplicates.
            If Not Wizard.GetData(Of WizardData)().ProjectFileInfos.ContainsKey(info.Name) Then
                Wizard.GetData(Of WizardData)().ProjectFileInfos(info.Name) = info
            Else
                filesAdded.Remove(info)
            End If
        Next

        Return filesAdded.ToArray
    End Function

    ''' <summary>
    ''' Gathers the output names of every file already registered, which seeds the clash check in
    ''' GetOutputFileDisplayName.
    ''' </summary>
    Private Function GetReferenceFileNames() As List(Of String)

        Dim refnames As New List(Of String)
        For Each fi As Conversion.Lexicon.FileInfo In Wizard.GetData(Of WizardData)().ProjectFileInfos.Values
            refnames.Add(fi.OutputFileName)
        Next
        Return refnames
    End Function

    Private Sub ButtonEdit_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ButtonEdit.Click
        ' Runs only with a selection; when several rows are selected, the first one is edited.
        If ListViewProjectFiles.SelectedItems.Count = 0 Then Return

        Using dialog As New Edit
            Dim lvi As ListViewItem = ListViewProjectFiles.SelectedItems(0)
            Dim info As Conversion.Lexicon.FolderBasedOutputFileInfo = CType(lvi.Tag, Conversion.Lexicon.FolderBasedOutputFileInfo)
            dialog.OutputPath = info.OutputFileName
            dialog.InputPath = info.Name
            dialog.OutputFileCanbeOverrided = info.OutputFileOverrides
            If dialog.ShowDialog = DialogResult.OK Then
                ListViewProjectFiles.BeginUpdate()
                ' If the input path changed (ignoring case), the row and its dictionary entry are
                ' replaced, because the dictionary is keyed by input name.
                If Not info.Name.Equals(dialog.InputPath, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim info2 As New Conversion.Lexicon.FolderBasedOutputFileInfo(dialog.InputPath, dialog.OutputPath)
                    Dim lvi2 As New ListViewItem(New String() {lvi.SubItems(0).Text, info2.DisplayName, info2.Extension, info2.Path, info2.OutputFileDisplayName})
                    lvi2.Tag = info2
                    info2.Tag = lvi2
                    info2.OutputFileOverrides = dialog.OutputFileCanbeOverrided
                    ' The new row takes the old row's position and keeps its original number text.
                    ListViewProjectFiles.Items.Insert(ListViewProjectFiles.Items.IndexOf(lvi), lvi2)
                    ListViewProjectFiles.Items.Remove(lvi)
                    Wizard.GetData(Of WizardData)().ProjectFileInfos.Remove(info.Name)
                    Wizard.GetData(Of WizardData)().ProjectFileInfos(info2.Name) = info2
                    lvi2.Selected = True
                Else
                    ' With the same input file, only the output name and its display column
                    ' change.
                    info.OutputFileName = dialog.OutputPath
                    lvi.SubItems(4).Text = info.OutputFileDisplayName
                End If
                info.OutputFileOverrides = dialog.OutputFileCanbeOverrided
                ListViewProjectFiles.EndUpdate()
            End If
        End Using
    End Sub

    Private Sub ButtonBrowseFolder_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ButtonBrowseFolder.Click
        Using dialog As New FolderBrowserDialog
            dialog.Description = "Selects a folder to include all the files in it and subfolders recursively"
            ' The folder dialog starts at the current output folder.
            dialog.SelectedPath = Wizard.GetData(Of WizardData)().GetOutputFolder
            If dialog.ShowDialog = DialogResult.OK Then
                AddAllFiles(dialog.SelectedPath, dialog.SelectedPath)
            End If
        End Using
        ' Runs even when the dialog is cancelled.
        EnableButtons()
    End Sub
    Private Sub AddAllFiles(ByVal folder As String, ByVal basePath As String)
        Dim listOfFiles As New List(Of String)
        ' Searches every subfolder, so a large tree can take a while.
        For Each fileName As String In Directory.GetFiles(folder, "*.*", IO.SearchOption.AllDirectories)
            ' The extension is lower-cased with its dot removed, so "PLAN.GFX" matches "gfx".
            Dim ext As String = Path.GetExtension(fileName).Trim(New Char() {"."c}).ToLower
            If ext = ("gfx").ToLower OrElse ext = ("sptx").ToLower Then
                listOfFiles.Add(fileName)
            End If
        Next
        ' The chosen root is passed as the input base path for every file found.
        LoadFilesToListView(RegisterFiles(listOfFiles.ToArray, basePath))
    End Sub

    Private Sub ButtonRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonRemove.Click
        Dim filesSelected As New List(Of ListViewItem)
        ' Selected rows are copied first, because removing items from the list changes
        ' SelectedItems during the loop.
        For Each selected As Object In ListViewProjectFiles.SelectedItems
            filesSelected.Add(selected)
        Next
        For Each si As ListViewItem In filesSelected
            Dim info As Conversion.Lexicon.FileInfo = CType(si.Tag, Conversion.Lexicon.FileInfo)
            ListViewProjectFiles.Items.Remove(si)
            ' The dictionary entry goes too, so the next ShowPage does not bring the row back.
            Wizard.GetData(Of WizardData)().ProjectFileInfos.Remove(info.Name)
        Next
        ListViewProjectFiles.SelectedItems.Clear()
        EnableButtons()
    End Sub
    Private Sub ListViewProjectFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewProjectFiles.SelectedIndexChanged
        ' Edit needs exactly one selected row; Remove needs at least one.
        ButtonEdit.Enabled = ListViewProjectFiles.SelectedItems.Count = 1
        ButtonRemove.Enabled = ListViewProjectFiles.SelectedItems.Count > 0
    End Sub

    Private Sub TextBoxLexiconExcelFile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxLexiconExcelFile.TextChanged
        ' Every text change rebuilds LexiconFileInfo with column 2 and refills the column combo,
        ' discarding any earlier column choice.
        UpdateLexiconExcelFile(TextBoxLexiconExcelFile.Text, 2)
        ComboBoxExcelColumns.Items.Clear()
        If File.Exists(TextBoxLexiconExcelFile.Text) Then
            FillLexiconColumns(GetExcelColumns(TextBoxLexiconExcelFile.Text))
        End If
        EnableButtons()
    End Sub

    Private Sub ComboBoxExcelColumns_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxExcelColumns.SelectedIndexChanged
        ' Ignored while no column is selected or no lexicon file is set.
        If ComboBoxExcelColumns.SelectedItem Is Nothing OrElse Wizard.GetData(Of WizardData)().LexiconFileInfo Is Nothing Then Return
        ' Copies the chosen column's number into LexiconFileInfo, which is what a later step
        ' reads.
        Wizard.GetData(Of WizardData)().LexiconFileInfo.ExcelColumnIndex = CType(ComboBoxExcelColumns.SelectedItem, ComboItem).Number
    End Sub

    ''' <summary>
    ''' Returns Nothing after showing an error message if the workbook cannot be read, so every
    ''' caller must handle Nothing.
    ''' </summary>
    Private Function GetExcelColumns(ByVal filename As String) As Dictionary(Of Integer, String)
        Dim ret As Dictionary(Of Integer, String) = Nothing

        Try
            ret = Conversion.Lexicon.ExcelHelper.GetColumns(filename, 2)
        Catch ex As Exception
            MessageBox.Show(String.Format("Be sure that the selected file is valid lexicon Excel file and if it is opening, please close it for having access to the file.", ex.Message), "Lexicon Convertion Tool", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return ret
    End Function

    Private Sub FillLexiconColumns(ByVal list As Dictionary(Of Integer, String))
        If list IsNot Nothing Then
            For Each kvp As KeyValuePair(Of Integer, String) In list
                ComboBoxExcelColumns.Items.Add(New ComboItem With {.Name = kvp.Value, .Number = kvp.Key})
            Next
            If ComboBoxExcelColumns.Items.Count > 0 Then
                ' Selecting the first entry fires SelectedIndexChanged, which stores that column's
                ' number.
                ComboBoxExcelColumns.SelectedItem = ComboBoxExcelColumns.Items.Item(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Combo entry pairing a column number with its header name.
    ''' </summary>
    Private Class ComboItem
        Public Number As Integer
        Public Name As String

        Public Overrides Function ToString() As String
            ' Shows the name with a column letter counted from A, so Number 0 gives "A" and 2
            ' gives "C", for example "Term (C)".
            Return String.Format(String.Format("{0} ({1})", Name, Chr(AscW("A"c) + Number)))
        End Function
    End Class

    Private Sub ButtonOutputFolderBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOutputFolderBrowse.Click
        Using dialog As New FolderBrowserDialog
            ' The dialog opens at the folder currently in the text box.
            dialog.SelectedPath = TextBoxOutputFileDirectory.Text
            If dialog.ShowDialog = DialogResult.OK Then
                TextBoxOutputFileDirectory.Text = dialog.SelectedPath
                EnableButtons()
            End If
        End Using
    End Sub


    Private Sub TextBoxOutputFileDirectory_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxOutputFileDirectory.TextChanged
        ' The folder is stored first; if the box is empty, the stored folder is then read back and
        ' written into the box, which runs this handler once more.
        Wizard.GetData(Of WizardData)().SetOutputFolder(TextBoxOutputFileDirectory.Text)
        If String.IsNullOrEmpty(TextBoxOutputFileDirectory.Text) Then
            TextBoxOutputFileDirectory.Text = Wizard.GetData(Of WizardData)().GetOutputFolder
        End If
        ' Every registered folder-based entry is moved to the new output folder, so their output
        ' paths follow the text box.
        For Each fi As Conversion.Lexicon.FileInfo In Wizard.GetData(Of WizardData)().ProjectFileInfos.Values
            Dim item As Conversion.Lexicon.FolderBasedOutputFileInfo = TryCast(fi, Conversion.Lexicon.FolderBasedOutputFileInfo)
            If item IsNot Nothing Then
                item.OutputBaseDirectory = TextBoxOutputFileDirectory.Text
            End If
        Next
    End Sub


End Class
