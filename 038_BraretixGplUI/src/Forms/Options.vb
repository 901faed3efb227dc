Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI.UIPlatforms
Imports System.ComponentModel

Namespace Forms

''' <summary>
''' Options dialog. It loads from My.Settings when shown, and on OK it saves them and pushes live
''' values to GeneralSettings and the application.
''' </summary>
Public Class Options

    ''' <summary>
    ''' Must be set before OK is clicked, because SaveSettings calls ClearDebugValues and
    ''' TrimMRUListToMaximum on it without a null check.
    ''' </summary>
    Private m_Application As GplApplication

    'There is a property to give access the the parent application
    '(needed to call ClearDebugValues method)
    Public Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(ByVal value As GplApplication)
            Me.m_Application = value
        End Set
    End Property

#Region "Form event handlers"

    'Default help file for Gpl Designer
    Private Sub Options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Refer to the Gpl Designer help file when the user presses the help button
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        'Initialize the user interface
        InitializeUI()

        ' Load the preferences
        LoadSettings()

    End Sub

    'A click on the OK button saves the options
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        'Save the settings in the application settings
        SaveSettings()
        ' btnOK sets no DialogResult, so the form is closed here.
        Me.Close()
    End Sub

#End Region

#Region "My methods"
    
    ' Load the preferences from My.Settings
    Private Sub LoadSettings()

        'General tab
        Me.cboRenumberWorkOfflineOption.SelectedIndex = My.Settings.RenumberWorkingOfflineOptions
        ' SelectedIndex must be a valid item index, 0 for Metric or 1 for US. InitializeUI has to
        ' fill the renumber combo before this method runs.
        Me.cboMeasurementSystem.SelectedIndex = My.Settings.MeasurementSystem
        Me.chkOpenAllDocuments.Checked = My.Settings.OpenAllDocumentsAtStartup
        Me.chkAutoSaveProject.Checked = My.Settings.AutoSaveProjectWhenSendingCode
        Me.chkUpdateProjectNameWhenExporting.Checked = My.Settings.UpdateProjectNameWhenExporting
        Me.chkUpdateOutgoingTagName.Checked = My.Settings.UpdateOutgoingTagName
        Me.chkClearDebugValues.Checked = My.Settings.ClearDebugWhenStopDebugging
        ' NumericUpDown throws if the stored value is outside Minimum..Maximum. That range is
        ' 0..20 for both recent lists and 20..50 for undo levels.
        Me.nudNumberOfRecentFormats.Value = My.Settings.MaximumRecentFormats
        Me.nudNumberOfRecentProjets.Value = My.Settings.MaximumRecentProjets
        Me.nupNumberUndoLevels.Value = My.Settings.NumberUndoLevels
        Me.chkDisplayFarDebug.Checked = My.Settings.DisplayDebugValuesOnInputs
        Me.chkDisplayErrorTooltips.Checked = My.Settings.DisplayErrorTooltips
        Me.chkUseBackgroundCompiler.Checked = My.Settings.UseBackgroundCompiler
        Me.chkCompileEvenOverPendingTasks.Checked = My.Settings.CompileEvenOverPendingTasks

        'Network tab
        Me.chkRenameNv.Checked = My.Settings.RenameNetworkVariable
        ' Assigning chkRenameNv its current value raises no CheckedChanged, so the prefix box's
        ' enabled state is refreshed explicitly below.
        Me.chkAddNvPrefix.Checked = My.Settings.AddNetWorkVariablePrefix

        'Update the network variable prefix check box
        UpdateNetWorkVariablePrefixCheckBox()

    End Sub

    'Save the settings in the applicaiton settings (My.Settings)
    Private Sub SaveSettings()

        'General tab
        My.Settings.MeasurementSystem = Me.cboMeasurementSystem.SelectedIndex
        My.Settings.RenumberWorkingOfflineOptions = Me.cboRenumberWorkOfflineOption.SelectedIndex
        My.Settings.OpenAllDocumentsAtStartup = Me.chkOpenAllDocuments.Checked
        My.Settings.AutoSaveProjectWhenSendingCode = Me.chkAutoSaveProject.Checked
        My.Settings.UpdateProjectNameWhenExporting = Me.chkUpdateProjectNameWhenExporting.Checked
        My.Settings.ClearDebugWhenStopDebugging = Me.chkClearDebugValues.Checked
        My.Settings.UpdateOutgoingTagName = Me.chkUpdateOutgoingTagName.Checked
        My.Settings.MaximumRecentFormats = Me.nudNumberOfRecentFormats.Value
        My.Settings.NumberUndoLevels = Me.nupNumberUndoLevels.Value
        My.Settings.DisplayErrorTooltips = Me.chkDisplayErrorTooltips.Checked
        My.Settings.UseBackgroundCompiler = Me.chkUseBackgroundCompiler.Checked
        My.Settings.CompileEvenOverPendingTasks = Me.chkCompileEvenOverPendingTasks.Checked

        'Network tab
        My.Settings.RenameNetworkVariable = Me.chkRenameNv.Checked
        My.Settings.AddNetWorkVariablePrefix = Me.chkAddNvPrefix.Checked

        'Display debug values may need to update the application
        If My.Settings.DisplayDebugValuesOnInputs <> Me.chkDisplayFarDebug.Checked Then
            'Store the new value in the settings
            My.Settings.DisplayDebugValuesOnInputs = Me.chkDisplayFarDebug.Checked

            'Clear the debug values
            Me.m_Application.ClearDebugValues()

        End If

        'Update number of MRU projets
        My.Settings.MaximumRecentProjets = Me.nudNumberOfRecentProjets.Value

        'Keep only the newset projects in the MRU List
        Me.m_Application.TrimMRUListToMaximum()

        'Physical settings save
        My.Settings.Save()


        'Set the info class with the appropriate settings (this is where the UI
        'stores the realtime settings as opposed to the MySettings)
        GeneralSettings.NumberOfUndoLevels = Me.nupNumberUndoLevels.Value
        ' My.Settings.Save above persists these values. GeneralSettings holds the copies the
        ' running session reads.
        GeneralSettings.RenameNetworkVariable = Me.chkRenameNv.Checked
        GeneralSettings.AddPrefixToNetWorkVariable = Me.chkAddNvPrefix.Checked

    End Sub

    'Rename network variable is checked, then the user can add a nvi/nvo prefix?
    Private Sub chkRenameNv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRenameNv.CheckedChanged
        UpdateNetWorkVariablePrefixCheckBox()
    End Sub

    'The user can add a nvi/nvo prefix if it wants to rename network variables on blocks rename operations
    Private Sub UpdateNetWorkVariablePrefixCheckBox()
        ' When disabled, chkAddNvPrefix keeps its checked state and that state is still saved.
        Me.chkAddNvPrefix.Enabled = Me.chkRenameNv.Checked
    End Sub

    'Edition of default program page
    Private Sub btnPageSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPageSize.Click

        'Create a temporary document
        Dim l_Document As IDrawingDocument = New DrawingDocument

        'Set the page size depending on the option
        l_Document.PageSetup.PageSize = GeneralSettings.DrawingSheetPageSize
        l_Document.PageSetup.PageSizeOption = GeneralSettings.DrawingSheetPageSizeOption

        'Create the page setup dialog with the document's PageSetup object
        Dim l_PageSetupDialog As New Braretix.Gpl.UI.Printing.PageSetupDialog
        ' The temporary document only carries PageSetup. The chosen size is read back from
        ' l_Document after OK.
        l_PageSetupDialog.Document = l_Document

        'Show the dialog
        If l_PageSetupDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            'OK was pressed so if the user clicks OK, save it to the settings
            GeneralSettings.DrawingSheetPageSize = l_Document.PageSetup.PageSize
            GeneralSettings.DrawingSheetPageSizeOption = l_Document.PageSetup.PageSizeOption

            'Save in My Settings
            My.MySettings.Default.DrawingSheetPageSize = GeneralSettings.DrawingSheetPageSize
            ' These values take effect at once, even if the Options dialog is later cancelled.
            ' They reach disk only when My.Settings.Save runs, such as on OK.
            My.MySettings.Default.DrawingSheetPageSizeOption = GeneralSettings.DrawingSheetPageSizeOption

        End If

    End Sub

#End Region


#Region "Display functions   "

    'Fill up the combo box with the offline renumber option
    Private Sub InitializeUI()

        'Clear the renumber combo
        Me.cboRenumberWorkOfflineOption.Items.Clear()

        ' The saved renumber setting is this combo's index, which follows Enum.GetValues order
        ' (ascending underlying value). Reordering or inserting enum values changes what stored
        ' settings mean.
        For Each l_RenumberOption As RenumberOptions In [Enum].GetValues(GetType(RenumberOptions))

            Me.cboRenumberWorkOfflineOption.Items.Add(GetItemDisplayName(l_RenumberOption))

        Next

    End Sub

    'Return the description attribute of the enum item
    Private Function GetItemDisplayName(ByVal index As RenumberOptions) As String
        ' The field is looked up by name, so enum values sharing a number resolve to the same
        ' field.
        Dim attributes() As DescriptionAttribute = _
            CType(Attribute.GetCustomAttributes(GetType(RenumberOptions).GetField(index.ToString()), GetType(DescriptionAttribute)), DescriptionAttribute())
        If (attributes.Length > 0) Then
            Return attributes(0).Description
        End If
        ' A value without a Description shows as an empty item.
        Return String.Empty
    End Function

#End Region 'Display functions 
End Class
End Namespace
