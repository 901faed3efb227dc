' Lets the user edit a PrintDocument's printer settings and a drawing document's page setup in one
' dialog. Which tabs appear depends on whether PrintDocument is set and whether Document is an
' IDrawingDocument. The Load handler fills the controls from those objects. Printer-tab handlers
' then write each change straight into the PrintDocument, and page-tab handlers keep the working
' page size in m_PageSize. OK checks every error mark before saving to the document and
' application settings; Cancel puts back the printer name, paper size and orientation captured at
' load. m_IsLocked keeps the page-tab handlers quiet while code itself changes those controls.
Imports System.Drawing.Printing
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.DrawingDocument
Imports Braretix.Network.Data
Imports Braretix.Shared.Runtime

Namespace Printing
''' <summary>A dialog to set up a document or a printer</summary>
''' <remarks>
''' <para>In order to work correctly, the PageSettings displayed by the <see cref="PageSetupDialog"/> 
''' should be synchronized with the PageSettings of the printer used to print the document.</para>
''' </remarks>
Partial Public Class PageSetupDialog

#Region "Enums"
    ''' <summary>
    ''' One mode per combination of supplied objects, as DialogMode works it out; the tab and group
    ''' box helpers read it to decide what is shown.
    ''' </summary>
    Private Enum SetupDialogMode
        Undefined
        Printer
        Document
        Page
    End Enum
#End Region

#Region "Fields"

    ''' <summary>Print document used for content printing.
    ''' When null, the setup page is used in page page only </summary>
    Private m_PrintDocument As PrintDocument

    ''' <summary>Document to be printed.
    ''' When drawing document, the setup page is included</summary>
    Private m_Document As IDocument

    ''' <summary>Size of the document including margins.</summary>
    Private m_PageSize As Size

    ''' <summary>While dialog is initializing, no event messages are triggered</summary>
    Private m_IsInitializing As Boolean = True

    ''' <summary>Locks multiple event triggering</summary>
    Private m_IsLocked As Boolean = True

    ''' <summary>Store the initital default printer name in case the setup is canceled.</summary>
    Private m_InitPrinterName As String

    ''' <summary>Store the initital default printer paper size in case the setup is canceled.</summary>
    Private m_InitPrinterPaperSize As System.Drawing.Printing.PaperSize

    ''' <summary>Store the initital default printer paper orientation in case the setup is canceled.</summary>
    Private m_InitPrinterLandscape As Boolean

    ''' <summary>Pre-set values of paper size options</summary>
    Private m_PredefinedPaperSize() As PaperSize

    ''' <summary>
    ''' Tab index requested through SelectedTab; it is kept so it can be applied again when a tab
    ''' page is added during Load.
    ''' </summary>
    Private m_CustomtabIndex As Integer

#End Region

    ''' <summary>
    ''' PrintDocument and Document are read only when the form loads, so both must be set before the
    ''' dialog is shown.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Public Properties"
    ''' <summary>Gets or sets the <see cref="PrintDocument"/>.
    ''' for printer setup</summary>
    Public Property PrintDocument() As PrintDocument
        Get
            Return m_PrintDocument
        End Get
        Set(ByVal value As PrintDocument)
            ' Only read by the Load handler and the later handlers; replacing it after the dialog
            ' has loaded does not reload the printer controls.
            m_PrintDocument = value
        End Set
    End Property

    ''' <summary>Gets or Sets the <see cref="IDocument"/></summary>
    ''' <remarks>Set to <c>Drawing</c> to show the page setup tab</remarks>
    Public Property Document() As IDocument
        Get
            Return m_Document
        End Get
        Set(ByVal value As IDocument)
            ' Only an IDrawingDocument brings in the page tab; any other IDocument is treated like
            ' no document at all.
            m_Document = value
        End Set
    End Property

#End Region

#Region "Private Properties"

    ''' <summary>Gets the mode displayed in the dialog</summary>
    Private ReadOnly Property DialogMode() As SetupDialogMode
        Get
            ' Example: PrintDocument set and Document an IDrawingDocument gives Document (both
            ' tabs); no PrintDocument but a drawing gives Page; PrintDocument alone gives Printer;
            ' neither gives Undefined, which removes both tabs.
            Dim hasDocument As Boolean = (Not m_PrintDocument Is Nothing)
            Dim hasDrawing As Boolean = (Not m_Document Is Nothing AndAlso TypeOf m_Document Is IDrawingDocument)
            If True And hasDocument And hasDrawing Then Return SetupDialogMode.Document
            If True And Not hasDocument And hasDrawing Then Return SetupDialogMode.Page
            If True And hasDocument And Not hasDrawing Then Return SetupDialogMode.Printer
            Return SetupDialogMode.Undefined
        End Get
    End Property

    ''' <summary>
    ''' The index refers to the tabs present at that moment, so in Page mode index 0 is the page tab
    ''' because the printer tab has been removed.
    ''' </summary>
    Public Property SelectedTab() As Integer
        Get
            Return Me.TabControl1.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            ' The value is stored even when no tab has that index yet, so the tab pages added in
            ' Load can select it later.
            m_CustomtabIndex = value
            If value >= 0 And value < Me.TabControl1.TabCount Then Me.TabControl1.SelectTab(value)
        End Set
    End Property

#End Region

#Region "OK_Button"

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        '------------------------------------------------------- range checking
        If Not IsPageValid() Then
            ' The dialog stays open, leaving the error marks on the controls for the user to
            ' correct.
            MessageBox.Show(My.Resources.UI_Strings.PageSetupDialog_OK_Button_Click_PageContainsErrors, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Margins are written into the PrintDocument before the page block runs, because the
        ' fit-to-page zoom computed in SavePagePrintZoom reads these margins.
        If (Not m_PrintDocument Is Nothing) Then
            SavePrintMargins()
            PersistPrinterSettings()
        End If

        ' By this point any printer changes have already been written and persisted, whether or
        ' not the page size below passes.
        If (TypeOf Document Is IDrawingDocument) Then
            Try
                ' ValidatePageSize reports a bad size by throwing, and its message is what the
                ' user sees here.
                ValidatePageSize()
            Catch ex As Exception
                MessageBox.Show(ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End Try
            SavePageSize()
            SavePagePrintZoom()
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
        ' Locking again after Close stops any handler that fires while the form is closing from
        ' changing m_PageSize.
        m_IsLocked = True
    End Sub

#End Region

#Region "Cancel_Button"

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Margins need no restoring here, because they reach the PrintDocument only through
        ' SavePrintMargins on OK.
        RestorePrinterInitialSettings()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        m_IsLocked = True
    End Sub

#End Region

#Region "Form"

    Private Sub BraretixPageSetupDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        m_IsInitializing = True

        ' Clears error marks left from an earlier showing of the same dialog instance, which
        ' IsPageValid would otherwise still count.
        epMain.Clear()
        AdjustDialogToMode()
        InitCaptions()

        If Not m_PrintDocument Is Nothing Then
            ' The initial settings must be captured before LoadPrinter. When the printer name is
            ' found, selecting it raises cboPrinter_SelectedIndexChanged, which rewrites the
            ' printer name and reloads the paper sizes, and the paper size selection can then
            ' replace DefaultPageSettings.PaperSize.
            PreservePrinterInitialSettings()
            LoadPrinter()
            LoadPrintSource()
            LoadPrintMargins()
            LoadPrintOrientation()
        End If

        If (TypeOf Me.Document Is IDrawingDocument) Then
            ' The lock silences the option, orientation, predefined, custom-size and zoom handlers
            ' while controls are filled. It is released only here, so in Printer mode the page-tab
            ' handlers stay locked for the dialog's whole lifetime.
            m_IsLocked = True
            ' The predefined list must exist before LoadPageSize, because SelectPagePredefinedSize
            ' indexes m_PredefinedPaperSize.
            LoadPagePredefinedSizes()
            LoadPageSize()
            LoadPagePrintZoom()
            LoadPageOrientation()
            LoadPagePreview()
            EnablePageOptionControls()
            m_IsLocked = False
        End If

        m_IsInitializing = False
    End Sub

#End Region

    ''' <summary>Setups the dialog displayed tabs according to the current setup mode</summary>
    Private Sub AdjustDialogToMode()
        ' Tab pages are added or removed first, so the size adjustments below measure the layout
        ' that will actually be shown.
        HideOrShowPrinterTab()
        HideOrShowPageTab()
        HideOrShowPageSizeSameAsPrinterCheckBox()
        HideOrShowPageZoomGroupBox()
        AdjustPageSizeOptionSize()
        AdjustDialogSize()
        Refresh()
    End Sub

    ''' <summary>Hide or show the printer tab</summary>
    Private Sub HideOrShowPrinterTab()
        'Do not allow for more than a printable document as it would cause overridding
        'the current print setup document (no trivial event provided) -this might change
        If DialogMode = SetupDialogMode.Printer OrElse DialogMode = SetupDialogMode.Document Then
            If Not TabControl1.TabPages.Contains(TabPage1) Then
                ' Reading Handle creates the tab control's window before the insert; the insert at
                ' index 0 relies on that handle existing.
                Dim handle As IntPtr = TabControl1.Handle
                ' Inserting at 0 keeps the printer tab ahead of the page tab when both are
                ' present.
                TabControl1.TabPages.Insert(0, TabPage1)
                If TabControl1.TabPages.Count > 1 Then
                    TabControl1.SelectedIndex = m_CustomtabIndex
                End If
            End If
        Else
            If TabControl1.TabPages.Contains(TabPage1) Then
                TabControl1.TabPages.Remove(TabPage1)
            End If
        End If
    End Sub

    ''' <summary>Hide or show the page tab</summary>
    Private Sub HideOrShowPageTab()
        'Do not allow for more than a printable document as there is only one Drawing
        'setup - this might change
        If DialogMode = SetupDialogMode.Page OrElse DialogMode = SetupDialogMode.Document Then
            If Not TabControl1.TabPages.Contains(TabPage2) Then
                ' Add places the page tab last, after the printer tab if that one is shown.
                TabControl1.TabPages.Add(TabPage2)
                If TabControl1.TabPages.Count > 1 Then
                    TabControl1.SelectedIndex = m_CustomtabIndex
                End If
            End If
        Else
            If TabControl1.TabPages.Contains(TabPage2) Then
                TabControl1.TabPages.Remove(TabPage2)
            End If
        End If
    End Sub

    ''' <summary>Shows the Page size option to "same as printer size" when in Document mode</summary>
    Private Sub HideOrShowPageSizeSameAsPrinterCheckBox()
        ' The "same as printer" page size option only makes sense when both a printer and a
        ' drawing are present.
        Panel1.Visible = (DialogMode = SetupDialogMode.Document)
    End Sub

    Private Sub HideOrShowPageZoomGroupBox()
        GroupBox4.Visible = (DialogMode = SetupDialogMode.Printer OrElse DialogMode = SetupDialogMode.Document)
    End Sub

    ''' <summary>Use as minimum as space for the Groupbox3 (page size) size</summary>
    Private Sub AdjustPageSizeOptionSize()
        ' Sets the group box height to the flow panel's top plus the panel's preferred height at
        ' its current width, so the box ends just below its last option.
        GroupBox3.Height = FlowLayoutPanel2.Top + FlowLayoutPanel2.GetPreferredSize(New Size(FlowLayoutPanel2.Width, 0)).Height
    End Sub

    ''' <summary>Adjust Dialog Size according to the current dialog mode.</summary>
    Private Sub AdjustDialogSize()
        Dim isPrintZoomVisible As Boolean = (DialogMode = SetupDialogMode.Page OrElse DialogMode = SetupDialogMode.Document)
        Dim settingsLayoutPanel As FlowLayoutPanel = IIf(isPrintZoomVisible, Me.FlowLayoutPanel1, Me.FlowLayoutPanel3)
        Dim settingsTabpage As TabPage = IIf(isPrintZoomVisible, Me.TabPage2, Me.TabPage2)

        ' Preferred height of the panel at its current width, measured with the currently visible
        ' children.
        Dim settingsHeight As Integer = settingsLayoutPanel.GetPreferredSize(New Size(settingsLayoutPanel.Width, 0)).Height
        Dim settingsTotalHeight As Integer = settingsLayoutPanel.Top + settingsHeight + settingsLayoutPanel.Margin.Bottom
        Dim tabTotalHeight As Integer = settingsTabpage.Top + settingsTotalHeight + settingsTabpage.Margin.Bottom

        Dim diff As Integer = 0

        ' Example: a tab client height of 400 and a needed height of 350 give diff 50, so the form
        ' becomes 50 pixels shorter. A negative diff makes the form taller.
        diff = TabControl1.ClientSize.Height - tabTotalHeight

        Me.Height = Me.Height - diff
    End Sub

#Region "Load"

    ''' <summary>Init the control tabs according to the current printer settings</summary>
    ''' <remarks>Load the document size unit name</remarks>
    Private Sub InitCaptions()
        ' Captions name the unit in use, because every margin and size text box is shown in that
        ' unit and converted on save.
        gbMargins.Text = String.Format("Margins ({0})", GetUnitOnMeasurementSystem())
        optSizeCustom.Text = String.Format("Custom size ({0})", GetUnitOnMeasurementSystem())
    End Sub

    Private Sub LoadPrintPaperSize()
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Return

        Dim i As Integer
        ' Stays -1 when no listed paper matches, which leaves the combo with no selection;
        ' ValidateComboPrintPaperSize then flags it.
        Dim pageIndex As Integer = -1
        ' Items are rebuilt from scratch each time the printer changes, since every printer lists
        ' its own paper sizes.
        cboPaperSize.Items.Clear()

        For Each paperSize As System.Drawing.Printing.PaperSize In m_PrintDocument.PrinterSettings.PaperSizes
            cboPaperSize.Items.Add(paperSize.PaperName)
            ' The first paper whose width and height equal the default page paper is selected;
            ' with no match the index stays -1. Combo items follow PaperSizes order, which
            ' cboPageSize_SelectedValueChanged relies on when indexing by SelectedIndex. Under Mono
            ' the default paper and the printer's listed one may differ by a hundredth of an inch.
            If pageIndex = -1 AndAlso (Math.Abs(paperSize.Width - m_PrintDocument.DefaultPageSettings.PaperSize.Width) <= 1 And Math.Abs(paperSize.Height - m_PrintDocument.DefaultPageSettings.PaperSize.Height) <= 1) Then pageIndex = i
            i += 1
        Next
        ' Setting the index raises cboPageSize_SelectedValueChanged, which copies that PaperSizes
        ' entry into DefaultPageSettings.
        cboPaperSize.SelectedIndex = pageIndex
    End Sub

    Private Sub LoadPrintSource()
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Return

        ' The combo keeps the PaperSources order, because cboSource_SelectedValueChanged indexes
        ' PaperSources by SelectedIndex.
        cboSource.Items.Clear()
        For Each paperSource As System.Drawing.Printing.PaperSource In m_PrintDocument.PrinterSettings.PaperSources
            cboSource.Items.Add(paperSource.SourceName)
        Next

        ' A printer that reports no sources disables the combo, and ValidateComboPrintSource then
        ' accepts it as valid.
        If m_PrintDocument.PrinterSettings.PaperSources.Count = 0 Then
            cboSource.Enabled = False
        Else
            cboSource.Enabled = True
            ' A single source is selected directly; otherwise the default source is looked up by
            ' name, and a missing name gives index -1.
            If cboSource.Items.Count = 1 Then
                cboSource.SelectedIndex = 0
            Else
                cboSource.SelectedIndex = cboSource.FindStringExact(m_PrintDocument.DefaultPageSettings.PaperSource.SourceName)
            End If
        End If
    End Sub

    Private Sub LoadPrintMargins()
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Return

        ' Margins are stored in printer units and shown in the user's measurement system;
        ' SavePrintMargins converts them back.
        txtLeft.Text = GetValueOnMeasurementSystemFromPixel(m_PrintDocument.DefaultPageSettings.Margins.Left, My.Settings.MeasurementSystem)
        txtRight.Text = GetValueOnMeasurementSystemFromPixel(m_PrintDocument.DefaultPageSettings.Margins.Right, My.Settings.MeasurementSystem)
        txtTop.Text = GetValueOnMeasurementSystemFromPixel(m_PrintDocument.DefaultPageSettings.Margins.Top, My.Settings.MeasurementSystem)
        txtBottom.Text = GetValueOnMeasurementSystemFromPixel(m_PrintDocument.DefaultPageSettings.Margins.Bottom, My.Settings.MeasurementSystem)
    End Sub

    Private Sub LoadPrintOrientation()
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Return
        '------------------------------------------------------- business rules
        optPrintLandscape.Checked = m_PrintDocument.DefaultPageSettings.Landscape
        ' Both radios are set explicitly, so the portrait state is always the inverse of the
        ' landscape state loaded from the settings.
        optPrintPortrait.Checked = (Not optPrintLandscape.Checked)
    End Sub

    Private Sub LoadPrintPreview()
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Return

        '------------------------------------------------------- business rules
        If (cboPaperSize.Text <> String.Empty) Then
            ' In landscape the displayed width is the paper's height. Example: Letter 850 x 1100
            ' shows width 1100 and height 850 before unit conversion.
            If m_PrintDocument.DefaultPageSettings.Landscape = True Then
                lblPrintWidth.Text = GetValueOnMeasurementSystemFromPixel(m_PrintDocument.DefaultPageSettings.PaperSize.Height, My.Settings.MeasurementSystem)
                lblPrintHeight.Text = GetValueOnMeasurementSystemFromPixel(m_PrintDocument.DefaultPageSettings.PaperSize.Width, My.Settings.MeasurementSystem)
            Else
                lblPrintWidth.Text = GetValueOnMeasurementSystemFromPixel(m_PrintDocument.DefaultPageSettings.PaperSize.Width, My.Settings.MeasurementSystem)
                lblPrintHeight.Text = GetValueOnMeasurementSystemFromPixel(m_PrintDocument.DefaultPageSettings.PaperSize.Height, My.Settings.MeasurementSystem)
            End If
        Else
            ' An empty paper combo means no printer paper is in effect, so the labels are blanked
            ' rather than left showing a stale size.
            lblPrintWidth.Text = String.Empty
            lblPrintHeight.Text = String.Empty
        End If

        ' The orientation picture follows DefaultPageSettings even when no paper is selected.
        If m_PrintDocument.DefaultPageSettings.Landscape = True Then
            picPrintOrientation.Image = GplApplication.GetResourceImage("Landscape")
        Else
            picPrintOrientation.Image = GplApplication.GetResourceImage("Portrait")
        End If

    End Sub

    Private Sub LoadPrinter()
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Return
        '------------------------------------------------------- business rules
        cboPrinter.Items.Clear()

        ' Lists every printer installed on the machine, not only the one the document currently
        ' uses.
        For i As Integer = 0 To PrinterSettings.InstalledPrinters.Count - 1
            cboPrinter.Items.Add(PrinterSettings.InstalledPrinters(i))
        Next
        ' Selecting the current printer raises cboPrinter_SelectedIndexChanged, which fills the
        ' paper size and source combos; a name not in the list leaves no selection.
        cboPrinter.SelectedItem = m_PrintDocument.PrinterSettings.PrinterName
    End Sub

    ''' <summary>Force the document page size to equal the printer page size</summary>
    Private Sub UpdatePageSize()
        ' Only a page that follows the printer reacts to printer paper or orientation changes;
        ' predefined and custom pages keep their size.
        If (optSizeAsPrinter.Checked) Then
            GetSelectedPageSize()
            LoadPagePreview()
            LoadPageOrientation()
        End If
    End Sub

    ''' <summary>Init the document page size option controls with the current PageSettings</summary>
    Private Sub LoadPagePredefinedSizes()
        ' Six entries, indexes 0 to 5, in the same order as the combo items, so a combo index is
        ' also an array index.
        m_PredefinedPaperSize = New PaperSize(5) {}
        m_PredefinedPaperSize(0) = New PaperSize("Letter (8.5in X 11in)", 850, 1100)
        m_PredefinedPaperSize(1) = New PaperSize("Legal (8.5in X 14in)", 850, 1400)
        m_PredefinedPaperSize(2) = New PaperSize("Tabloid (11in X 17in)", 1100, 1700)
        m_PredefinedPaperSize(3) = New PaperSize("A4 (210mm X 297mm)", 827, 1169)
        m_PredefinedPaperSize(4) = New PaperSize("A3 (297mm X 420mm)", 1169, 1654)
        m_PredefinedPaperSize(5) = New PaperSize("A2 (420mm X 594mm)", 1654, 2339)

        cboPredefined.Items.Clear()
        For Each pageSize As PaperSize In m_PredefinedPaperSize
            cboPredefined.Items.Add(pageSize.PaperName)
        Next

        ' This index is only a starting value; LoadPageSizeOption replaces it with the size that
        ' matches the document, or -1.
        cboPredefined.SelectedIndex = 0
    End Sub

    Private Sub LoadPageSize()
        LoadPageSizeOption()
        LoadPageCustomSize()
    End Sub

    ''' <summary>Init the document page size option with the document's page setup</summary>
    Private Sub LoadPageSizeOption()
        ' The cast succeeds only because Load calls this path when Document is an
        ' IDrawingDocument.
        Dim docPageInfo As IDrawingDocument = CType(Document, IDrawingDocument)
        ' m_PageSize starts as the document's own size and is the working copy that every page
        ' handler updates until OK saves it.
        m_PageSize = docPageInfo.PageSize
        ' An option value outside these three leaves all radios as they were.
        Select Case docPageInfo.PageSetup.PageSizeOption
            Case PageSizeOptions.AsPrinter
                SafelyCheckPageSizeOption(optSizeAsPrinter)
            Case PageSizeOptions.Predefined
                SafelyCheckPageSizeOption(optSizePredefined)
            Case PageSizeOptions.Custom
                SafelyCheckPageSizeOption(optSizeCustom)
        End Select
        ' Runs whatever the option is, so switching to Predefined later shows the matching entry
        ' when there is one.
        SelectPagePredefinedSize()
    End Sub

    ''' <summary>Sets the page size from the selected page size option: the printer's paper, the
    ''' predefined size in the selected orientation, or the custom width and height</summary>
    Private Sub GetSelectedPageSize()
        ' The first checked option wins; with none checked m_PageSize is left as it was.
        Select Case True
            Case optSizeAsPrinter.Checked
                m_PageSize = New Size(GetPrintPaperWidth(), GetPrintPaperHeight())
            Case optSizePredefined.Checked
                ' With no predefined entry selected the current size is kept rather than indexing
                ' the array with -1.
                If cboPredefined.SelectedIndex < 0 Then Return
                Dim paper As PaperSize = m_PredefinedPaperSize(cboPredefined.SelectedIndex)
                m_PageSize = New Size(paper.Width, paper.Height)
                ApplyPageOrientationToPageSize()
            Case optSizeCustom.Checked
                ' CSng throws on text that is not a number, so the custom text handlers run this
                ' only after IsCustomSizeValid has accepted their text.
                If My.Settings.MeasurementSystem = MeasurementSystem.US Then
                    m_PageSize = New Size(CInt(GetPixelOnInch(CSng(txtCustomWidth.Text))), CInt(GetPixelOnInch(CSng(txtCustomHeight.Text))))
                Else
                    m_PageSize = New Size(CInt(GetPixelOnMillimeter(CSng(txtCustomWidth.Text))), CInt(GetPixelOnMillimeter(CSng(txtCustomHeight.Text))))
                End If
        End Select
    End Sub

    ''' <summary>Turns the page size to the selected orientation; a custom size shows the turned
    ''' width and height</summary>
    Private Sub ApplyPageOrientationToPageSize()
        ' A swap happens when the size's shape disagrees with the radio: landscape checked with
        ' width < height, or landscape unchecked with width >= height. Example: A4 827 x 1169 with
        ' Landscape checked becomes 1169 x 827. Once shape and radio agree a second call changes
        ' nothing.
        If optLandscape.Checked = (m_PageSize.Width < m_PageSize.Height) Then
            m_PageSize = New Size(m_PageSize.Height, m_PageSize.Width)
            If optSizeCustom.Checked Then
                ' Refilling the text boxes raises their TextChanged events, and the lock stops
                ' those handlers from recomputing the size from half-updated text; the caller's
                ' lock state is put back afterwards.
                Dim currentLock As Boolean = m_IsLocked
                m_IsLocked = True
                LoadPageCustomSize()
                m_IsLocked = currentLock
            End If
        End If
    End Sub

    ''' <summary>Tries to find the predefined size corresponding to the page size. Select this item if succeded</summary>
    Private Sub SelectPagePredefinedSize()
        ' Matching ignores orientation. Example: a landscape page of 1169 x 827 fails the first
        ' branch and matches entry 3 (827 x 1169) in the second.
        For i As Integer = 0 To m_PredefinedPaperSize.Length - 1
            ' A square page falls into the second branch and compares with width and height
            ' swapped, which gives the same result for a square.
            If m_PageSize.Height > m_PageSize.Width Then
                If m_PredefinedPaperSize(i).Height = m_PageSize.Height And m_PredefinedPaperSize(i).Width = m_PageSize.Width Then
                    cboPredefined.SelectedIndex = i
                    Return
                End If
            Else
                If m_PredefinedPaperSize(i).Height = m_PageSize.Width And m_PredefinedPaperSize(i).Width = m_PageSize.Height Then
                    cboPredefined.SelectedIndex = i
                    Return
                End If
            End If
        Next
        ' No predefined size matched exactly, so nothing is selected.
        cboPredefined.SelectedIndex = -1

    End Sub

    ''' <summary>Init the documetn custom page size with the document's PageSize width and height</summary>
    Private Sub LoadPageCustomSize()
        ' Both boxes are refilled together; under the lock their TextChanged handlers do nothing.
        txtCustomWidth.Text = GetValueOnMeasurementSystemFromPixel(m_PageSize.Width, My.Settings.MeasurementSystem)
        txtCustomHeight.Text = GetValueOnMeasurementSystemFromPixel(m_PageSize.Height, My.Settings.MeasurementSystem)
    End Sub

    Private Sub LoadPagePrintZoom()
        LoadPagePrintZoomOption()
        LoadPagePrintZoomValue()
    End Sub

    Private Sub LoadPagePrintZoomOption()
        Dim docPageInfo As IDrawingDocument = CType(Document, IDrawingDocument)
        ' Any other zoom option value leaves both radios untouched.
        Select Case docPageInfo.PageSetup.PrintZoomOption
            Case PrintZoomOptions.AdjustToValue
                optZoomTo.Checked = True
            Case PrintZoomOptions.FitToOnePage
                optZoomFit.Checked = True
        End Select
    End Sub

    Private Sub LoadPagePrintZoomValue()
        Dim docPageInfo As IDrawingDocument = CType(Document, IDrawingDocument)
        ' Written while Load holds the lock, so cboZoom_TextChanged does not replace an empty
        ' value with 100 or set an error here.
        cboZoom.Text = CStr(docPageInfo.PageSetup.PrintZoomValue)
    End Sub

    ''' <summary>Init the dcoument page orientation option with the page size orientation</summary>
    Private Sub LoadPageOrientation()
        ' A square page counts as portrait because only a strictly wider page checks Landscape.
        optLandscape.Checked = m_PageSize.Width > m_PageSize.Height
        optPortrait.Checked = (Not optLandscape.Checked)
    End Sub

    ''' <summary>Display a preview of the note size and orientation option ont the note preview page size option tab</summary>
    Private Sub LoadPagePreview()
        ' The labels show the working size, so they reflect unsaved choices as soon as m_PageSize
        ' changes.
        lblWidth.Text = GetValueOnMeasurementSystemFromPixel(m_PageSize.Width, My.Settings.MeasurementSystem)
        lblHeight.Text = GetValueOnMeasurementSystemFromPixel(m_PageSize.Height, My.Settings.MeasurementSystem)
        If m_PageSize.Width > m_PageSize.Height Then
            picOrientation.Image = GplApplication.GetResourceImage("Landscape")
        Else
            picOrientation.Image = GplApplication.GetResourceImage("Portrait")
        End If
    End Sub

    ''' <summary>
    ''' Checks the given radio and explicitly clears the other two size options instead of relying
    ''' on radio grouping.
    ''' </summary>
    Private Sub SafelyCheckPageSizeOption(ByVal targetRadio As RadioButton)
        targetRadio.Checked = True
        UncheckSibblingPageSizeOptions(targetRadio)
    End Sub

    Private Sub UncheckSibblingPageSizeOptions(ByVal targetRadio As RadioButton)
        ' The handler also runs for the radio being unchecked; returning here lets only the newly
        ' checked radio clear its siblings.
        If targetRadio.Checked = False Then Return
        Dim pageSizeOptions As New List(Of RadioButton)
        pageSizeOptions.Add(optSizeAsPrinter)
        pageSizeOptions.Add(optSizePredefined)
        pageSizeOptions.Add(optSizeCustom)

        ' Clearing a sibling raises its CheckedChanged, and the lock stops optSize_CheckedChanged
        ' from running for it; the previous lock state is restored at the end.
        Dim currentOptionsLock As Boolean = m_IsLocked
        m_IsLocked = True
        'Unchecks all siblings controls
        For Each pageOption As RadioButton In pageSizeOptions
            If ReferenceEquals(pageOption, targetRadio) Then Continue For
            If pageOption.Checked Then pageOption.Checked = False
        Next
        m_IsLocked = currentOptionsLock
    End Sub

    ''' <summary>Enable the document page option controls according to the current selected page size option</summary>
    Private Sub EnablePageOptionControls()
        'Enable controls related to the current Page Size option
        Dim pageSizeOptionChecked As Boolean = True
        ' Select Case True: each Case compares a radio's state to True, so the first checked
        ' option decides which controls are usable. Orientation is disabled when following the
        ' printer, because the printer's orientation rules there.
        Select Case pageSizeOptionChecked
            Case optSizeAsPrinter.Checked
                cboPredefined.Enabled = False
                txtCustomWidth.Enabled = False
                txtCustomHeight.Enabled = False
                gbOrientation.Enabled = False
            Case optSizePredefined.Checked
                cboPredefined.Enabled = True
                txtCustomWidth.Enabled = False
                txtCustomHeight.Enabled = False
                gbOrientation.Enabled = True
            Case optSizeCustom.Checked
                cboPredefined.Enabled = False
                txtCustomWidth.Enabled = True
                txtCustomHeight.Enabled = True
                gbOrientation.Enabled = True
        End Select

        'Enable controls relate to the Zoom factor
        Dim zoomOptionChecked As Boolean = True
        ' Same pattern: a typed zoom value is only editable when "adjust to" is chosen.
        Select Case zoomOptionChecked
            Case optZoomTo.Checked
                cboZoom.Enabled = True
            Case optZoomFit.Checked
                cboZoom.Enabled = False
        End Select
    End Sub


#End Region

#Region "Save"

    ''' <summary>Saves printer print margins in respect to the machine unit</summary>
    Private Sub SavePrintMargins()
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Return

        ' Margins(left, right, top, bottom) takes the converted values in that order.
        Try
            If My.Settings.MeasurementSystem = MeasurementSystem.US Then
                m_PrintDocument.DefaultPageSettings.Margins = New Margins(CInt(GetPixelOnInch(CSng(txtLeft.Text))), CInt(GetPixelOnInch(CSng(txtRight.Text))), CInt(GetPixelOnInch(CSng(txtTop.Text))), CInt(GetPixelOnInch(CSng(txtBottom.Text))))
            Else
                m_PrintDocument.DefaultPageSettings.Margins = New Margins(CInt(GetPixelOnMillimeter(CSng(txtLeft.Text))), CInt(GetPixelOnMillimeter(CSng(txtRight.Text))), CInt(GetPixelOnMillimeter(CSng(txtTop.Text))), CInt(GetPixelOnMillimeter(CSng(txtBottom.Text))))
            End If
        Catch ex As Exception
            ' Text that cannot be converted, for example empty or non-numeric, resets all four
            ' margins to zero rather than failing OK.
            m_PrintDocument.DefaultPageSettings.Margins = New Margins(0, 0, 0, 0)
        End Try
    End Sub

    ''' <summary>Saves selected document page size according to the selected option</summary>
    Private Sub SavePageSize()
        Dim docPageInfo As IDrawingDocument = CType(Document, IDrawingDocument)

        ' The first checked option decides which option is stored; m_PageSize is saved in every
        ' case.
        Select Case True
            Case optSizeAsPrinter.Checked
                docPageInfo.PageSetup.PageSizeOption = PageSizeOptions.AsPrinter
            Case optSizePredefined.Checked
                docPageInfo.PageSetup.PageSizeOption = PageSizeOptions.Predefined
            Case optSizeCustom.Checked
                docPageInfo.PageSetup.PageSizeOption = PageSizeOptions.Custom
        End Select
        docPageInfo.PageSize = m_PageSize
    End Sub

    Private Sub SavePagePrintZoom()
        Dim docPageInfo As IDrawingDocument = CType(Document, IDrawingDocument)
        ' The option is stored first; the value stored next depends on which radio is checked.
        Select Case True
            Case optZoomTo.Checked
                docPageInfo.PageSetup.PrintZoomOption = PrintZoomOptions.AdjustToValue
            Case optZoomFit.Checked
                docPageInfo.PageSetup.PrintZoomOption = PrintZoomOptions.FitToOnePage
        End Select

        ' Fit-to-page stores the computed percentage, so the document keeps the zoom that fitted
        ' this printer at save time.
        If optZoomFit.Checked = True Then
            docPageInfo.PageSetup.PrintZoomValue = GetPrintZoomValue()
        ElseIf optZoomTo.Checked = True And Not String.IsNullOrEmpty(cboZoom.Text) Then
            ' CInt rounds, so a typed "12.5" is stored as 12; an empty box leaves the previous
            ' value.
            docPageInfo.PageSetup.PrintZoomValue = CInt(cboZoom.Text)
        End If
    End Sub

    ''' <summary>Gets PredPrint margins with at least Hardmargin values</summary>
    ''' <returns>Print margi used for zoom calculation</returns>
    ''' <remarks>Depending of the printer, print margins could be larger than the expected one.
    ''' Printers do not accept margins that are smaller than HardMarginx and HardMarginY</remarks>
    Private Function GetAdjustedPrintingMargins() As System.Drawing.Printing.Margins
        ' Needs a PrintDocument, because the margins and hard margins come from its
        ' DefaultPageSettings.
        If m_PrintDocument Is Nothing Then Throw New InvalidOperationException("Uninitialized print document")
        ' A clone is adjusted so the PrintDocument's own margins stay as the user set them.
        Dim printMargins As System.Drawing.Printing.Margins = m_PrintDocument.DefaultPageSettings.Margins.Clone()

        'HardMarginY or Hardmargin could be > 0 when using certains printer drivers (HP Laserjet)
        If printMargins.Left < m_PrintDocument.DefaultPageSettings.HardMarginX Then printMargins.Left = CType(m_PrintDocument.DefaultPageSettings.HardMarginX, Integer)
        ' Each side is raised to at least the hard margin on its axis. Example: Left 10 with
        ' HardMarginX 25 becomes 25, while Left 40 stays 40.
        If printMargins.Top < m_PrintDocument.DefaultPageSettings.HardMarginY Then printMargins.Top = CType(m_PrintDocument.DefaultPageSettings.HardMarginY, Integer)
        If printMargins.Right < m_PrintDocument.DefaultPageSettings.HardMarginX Then printMargins.Right = CType(m_PrintDocument.DefaultPageSettings.HardMarginX, Integer)
        If printMargins.Bottom < m_PrintDocument.DefaultPageSettings.HardMarginY Then printMargins.Bottom = CType(m_PrintDocument.DefaultPageSettings.HardMarginY, Integer)
        Return printMargins
    End Function


    ''' <summary>Returns the printing percentage of the page according to the printer paper size and margins</summary>
    ''' <remarks>Calculated zoom is applied to the length (smallest paper side) that fixes the paper size
    ''' due to page margins</remarks>
    Private Function GetPrintZoomValue() As Integer
        ' Without a printer there is no paper to fit against, so the page prints at full size.
        If m_PrintDocument Is Nothing Then Return 100

        Dim printZoomValue As Integer
        Dim docPageInfo As IDrawingDocument = CType(Document, IDrawingDocument)
        Dim printMargins As System.Drawing.Printing.Margins
        Try
            ' Throws without a PrintDocument, and that case is caught below as 100.
            printMargins = GetAdjustedPrintingMargins()
            Dim widthPrintZoom As Integer
            Dim heightPrintZoom As Integer
            If m_PrintDocument.DefaultPageSettings.Landscape Then
                ' In landscape the paper's height is the printable width. Each side's ratio is
                ' truncated to a whole percent.
                widthPrintZoom = CType(Math.Truncate((m_PrintDocument.DefaultPageSettings.PaperSize.Height - printMargins.Left - printMargins.Right) / docPageInfo.PageSize.Width * 100), Integer)
                heightPrintZoom = CType(Math.Truncate((m_PrintDocument.DefaultPageSettings.PaperSize.Width - printMargins.Top - printMargins.Bottom) / docPageInfo.PageSize.Height * 100), Integer)
            Else
                widthPrintZoom = CType(Math.Truncate((m_PrintDocument.DefaultPageSettings.PaperSize.Width - printMargins.Left - printMargins.Right) / docPageInfo.PageSize.Width * 100), Integer)
                heightPrintZoom = CType(Math.Truncate((m_PrintDocument.DefaultPageSettings.PaperSize.Height - printMargins.Top - printMargins.Bottom) / docPageInfo.PageSize.Height * 100), Integer)
            End If

            ' Example: portrait Letter 850 x 1100 with 100 on each side and a page of 850 x 1100
            ' gives width 650 / 850 = 76 and height 900 / 1100 = 81, so 76. The cap at 100 means a
            ' small page is never enlarged.
            printZoomValue = Math.Min(Math.Min(widthPrintZoom, heightPrintZoom), 100)
        Catch ex As Exception
            ' Covers any failure of the calculation. A zero page dimension, for example, gives an
            ' infinite ratio that overflows the Integer conversion.
            printZoomValue = 100
        End Try
        Return printZoomValue
    End Function

    ''' <summary>Save the currents printer settings to the application settings</summary>
    Private Sub PersistPrinterSettings()
        '------------------------------------------------------- range checking
        If m_PrintDocument Is Nothing Then Return

        ' Only updates the My.Settings values; nothing here writes the settings to storage.
        My.Settings.PrinterName = m_PrintDocument.DefaultPageSettings.PrinterSettings.PrinterName
        My.Settings.PrinterPaperSize = m_PrintDocument.DefaultPageSettings.PaperSize
        My.Settings.PrinterPaperSource = m_PrintDocument.DefaultPageSettings.PaperSource
        My.Settings.PrinterLandscape = m_PrintDocument.DefaultPageSettings.Landscape
        PersistPrinterMargins()
    End Sub


    ''' <summary>Save the currents printer margins to the application settings</summary>
    ''' <remarks>Margins are encoded into the setting as follow (without quotes) "left | right | top | bottom".
    ''' Left, Top, Right and Bottom values are in pixels</remarks>
    Private Sub PersistPrinterMargins()
        '------------------------------------------------------- range checking
        If m_PrintDocument Is Nothing Then Return
        ' Margins of Nothing first set an empty string.
        If m_PrintDocument.DefaultPageSettings.Margins Is Nothing Then
            My.Settings.PrinterMargins = String.Empty
        End If

        ' Example: margins 100, 100, 50 and 50 are stored as "100|100|50|50".
        Dim margins As New System.Text.StringBuilder
        margins.Append(m_PrintDocument.DefaultPageSettings.Margins.Left)
        margins.Append("|")
        margins.Append(m_PrintDocument.DefaultPageSettings.Margins.Right)
        margins.Append("|")
        margins.Append(m_PrintDocument.DefaultPageSettings.Margins.Top)
        margins.Append("|")
        margins.Append(m_PrintDocument.DefaultPageSettings.Margins.Bottom)

        My.Settings.PrinterMargins = margins.ToString
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' Each margin is checked against its opposite margin and the printer paper's extent in the
    ''' current orientation.
    ''' </summary>
    Private Sub ValidatePrintMargins()
        ValidatePrintLeftMargin()
        ValidatePrintRightMargin()
        ValidatePrintTopMargin()
        ValidatePrintBottomMargin()
    End Sub

    Private Sub ValidatePrintLeftMargin()
        '------------------------------------------------------- range checking
        If Not IsNumericAndNonNegative(txtLeft) Then Return
        ' Left and right are measured against the paper width, and top and bottom against the
        ' height, as GetPrintPaperWidth and GetPrintPaperHeight return them for the current
        ' orientation.
        If Not IsMarginValid(txtLeft, txtRight, GetPrintPaperWidth) Then Return
        ' The error is cleared only when both checks pass; a failing check leaves the error it
        ' just set.
        epMain.SetError(txtLeft, String.Empty)
    End Sub

    Private Sub ValidatePrintRightMargin()
        '------------------------------------------------------- range checking
        If Not IsNumericAndNonNegative(txtRight) Then Return
        If Not IsMarginValid(txtRight, txtLeft, GetPrintPaperWidth) Then Return
        epMain.SetError(txtRight, String.Empty)
    End Sub

    Private Sub ValidatePrintTopMargin()
        '------------------------------------------------------- range checking
        If Not IsNumericAndNonNegative(txtTop) Then Return
        If Not IsMarginValid(txtTop, txtBottom, GetPrintPaperHeight) Then Return
        epMain.SetError(txtTop, String.Empty)
    End Sub

    Private Sub ValidatePrintBottomMargin()
        '------------------------------------------------------- range checking
        If Not IsNumericAndNonNegative(txtBottom) Then Return
        If Not IsMarginValid(txtBottom, txtTop, GetPrintPaperHeight) Then Return
        epMain.SetError(txtBottom, String.Empty)
    End Sub

    ''' <summary>
    ''' An empty printer text is flagged, and IsPageValid blocks OK on it outside Page mode.
    ''' </summary>
    Private Function ValidateComboPrinter() As Boolean
        If String.IsNullOrEmpty(cboPrinter.Text) Then
            epMain.SetError(cboPrinter, "Please select a printer.")
            Return False
        End If

        epMain.SetError(cboPrinter, String.Empty)
        Return True
    End Function

    Private Function ValidateComboPrintPaperSize() As Boolean
        If String.IsNullOrEmpty(cboPaperSize.Text) Then
            epMain.SetError(cboPaperSize, "Please select a paper size.")
            Return False
        Else
            epMain.SetError(cboPaperSize, String.Empty)
            Return True
        End If

    End Function

    Private Function ValidateComboPrintSource() As Boolean
        ' A disabled source combo belongs to a printer that reports no sources, so an empty choice
        ' is accepted.
        If Not cboSource.Enabled Then
            epMain.SetError(cboSource, String.Empty)
            Return True
        End If

        If String.IsNullOrEmpty(cboSource.Text) Then
            epMain.SetError(cboSource, "Please select a paper source.")
            Return False
        End If
        epMain.SetError(cboSource, String.Empty)
        Return True
    End Function

     ''' <summary>
     ''' Checks if the text to be converted to a double in invariant culture can be converted without
     ''' regional separator validation.
     ''' </summary>
     ''' <param name="text">The text to be converted.</param>
     ''' <returns>True if the text can de converted, false otherwise</returns>
    Public Function IsNumeric(ByVal text As String) As Boolean
        ' Double.TryParse without a format provider uses the current culture, which matches the
        ' CDbl and CSng conversions used on the same text.
        Return Double.TryParse(text, Nothing)
    End Function

    ''' <summary>
    ''' Error marks set by the change handlers decide validity; nothing is re-validated here except
    ''' the three printer combos.
    ''' </summary>
    Private Function IsPageValid()
        '------------------------------------------------------- range checking
        For Each _control As Control In Controls
            ' Walks every control on the form recursively, and one non-blank error mark anywhere
            ' rejects OK.
            If Not (IsControlValid(_control)) Then Return False
        Next

        ' In Page mode the printer tab is removed, so its combos are skipped.
        If DialogMode <> SetupDialogMode.Page AndAlso Not (ValidateComboPrinter() AndAlso ValidateComboPrintPaperSize() AndAlso ValidateComboPrintSource()) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Signals a bad size by throwing an ArgumentException whose message comes from
    ''' DrawingDocument; OK_Button_Click catches it and shows it.
    ''' </summary>
    Private Function ValidatePageSize() As Boolean
        '------------------------------------------------------- range checking
        If Not (DrawingDocument.IsPageSizeValid(m_PageSize)) Then
            Throw New ArgumentException(DrawingDocument.GetPageSizeErrorInfo(m_PageSize, My.Settings.MeasurementSystem, True))
        End If
    End Function

#End Region

#Region "Tools"
    ''' <summary>Gets the unit name with regards to the system of measurement used</summary>
    Private Function GetUnitOnMeasurementSystem() As String
        ' The unit name comes from the measurement system setting, the same setting every
        ' conversion in this dialog uses.
        Return DrawingDocument.GetUnitNameOnMeasurementSystem(My.Settings.MeasurementSystem)
    End Function

#End Region

#Region "Validation"

    ''' <summary>
    ''' Containers are valid when all their children are; only leaf controls have their error text
    ''' checked.
    ''' </summary>
    Private Function IsControlValid(ByVal control As Control) As Boolean
        '------------------------------------------------------- business rules
        If control.Controls.Count > 0 Then
            ' Mono's provider adds its error icon beside the control, in this container, so the
            ' loop runs over a copy of the controls.
            For Each subControl As Control In control.Controls.Cast(Of Control).ToList()
                If Not (IsControlValid(subControl)) Then Return False
            Next
        ElseIf (Not String.IsNullOrEmpty(epMain.GetError(control).Trim)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' pageSize is the paper extent along the same axis. When margin2 is positive, the two margins
    ''' together must leave room on the paper. Example: converted margins 400 and 450 on a width of
    ''' 850 fail, because 400 &gt;= 850 - 450.
    ''' </summary>
    Private Function IsMarginValid(ByVal margin1 As TextBox, ByVal margin2 As TextBox, ByVal pageSize As Integer) As Boolean
        '------------------------------------------------------- business rules
        If IsNumeric(margin2.Text) AndAlso CDbl(margin2.Text) > 0 Then

            If GetPixelValueOnMeasurementSystem(CSng(margin1.Text), My.Settings.MeasurementSystem) >= (pageSize - GetPixelValueOnMeasurementSystem(CSng(margin2.Text), My.Settings.MeasurementSystem)) Then
                epMain.SetError(margin1, "The margins are overlapping.")

                Return False
            End If
        Else
            ' A zero or unreadable opposite margin is ignored, and margin1 only has to be smaller
            ' than the paper.
            If GetPixelValueOnMeasurementSystem(CSng(margin1.Text), My.Settings.MeasurementSystem) >= pageSize Then

                epMain.SetError(margin1, "The margin cannot be larger than the paper.")
                Return False

            End If

        End If


        Return True
    End Function

    ''' <summary>
    ''' An empty box is treated as zero: writing "0" raises TextChanged again, and that run
    ''' validates the new text.
    ''' </summary>
    Private Function IsNumericAndNonNegative(ByVal value As TextBox) As Boolean
        '------------------------------------------------------- business rules
        If String.IsNullOrEmpty(value.Text.Trim) Then
            value.Text = "0"
            value.SelectAll()
        End If

        '------------------------------------------------------- range checking
        If Not IsNumeric(value.Text) Then
            ' Returning without clearing keeps the error mark, which makes IsPageValid reject OK.
            epMain.SetError(value, "The margin must be a numeric value.")
            Return False
        ElseIf (CDbl(value.Text) < 0) Then
            epMain.SetError(value, "The margin must be greater than 0.")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks in order empty, non-numeric, then not positive, so each text box gets at most one
    ''' message; zero is rejected.
    ''' </summary>
    Private Function IsCustomSizeValid(ByVal value As TextBox) As Boolean
        '------------------------------------------------------- range checking
        If String.IsNullOrEmpty(value.Text.Trim) Then
            epMain.SetError(value, "The size cannot be empty.")
            Return False
        ElseIf Not IsNumeric(value.Text) Then
            epMain.SetError(value, "The size must be a numeric value.")
            Return False
        ElseIf Not (CDbl(value.Text) > 0) Then
            epMain.SetError(value, "The size must be greater than 0.")
            Return False
        End If

        '------------------------------------------------------- business rules
        epMain.SetError(value, String.Empty)
        Return True
    End Function

    ''' <summary>
    ''' Landscape swaps the paper's sides. Example: Letter 850 x 1100 in landscape gives a height of
    ''' 850.
    ''' </summary>
    Private Function GetPrintPaperHeight() As Integer
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Throw New InvalidOperationException("Uninitialized print document")

        '------------------------------------------------------- business rules
        If (m_PrintDocument.DefaultPageSettings.Landscape) Then
            Return m_PrintDocument.DefaultPageSettings.PaperSize.Width
        Else
            Return m_PrintDocument.DefaultPageSettings.PaperSize.Height
        End If
    End Function

    ''' <summary>
    ''' Mirror of GetPrintPaperHeight: in landscape the width is the paper's height, 1100 for
    ''' Letter.
    ''' </summary>
    Private Function GetPrintPaperWidth() As Integer
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Throw New InvalidOperationException("Uninitialized print document")

        '------------------------------------------------------- business rules
        If (m_PrintDocument.DefaultPageSettings.Landscape) Then
            Return m_PrintDocument.DefaultPageSettings.PaperSize.Height
        Else
            Return m_PrintDocument.DefaultPageSettings.PaperSize.Width
        End If
    End Function

#End Region

#Region "Printer tab events"

    ''' <summary>
    ''' Paper sizes and sources differ per printer, so both combos are rebuilt after the printer
    ''' name changes.
    ''' </summary>
    Private Sub cboPrinter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPrinter.SelectedIndexChanged
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Throw New InvalidOperationException("Uninitialized print document")

        '------------------------------------------------------- business rules
        m_PrintDocument.PrinterSettings.PrinterName = cboPrinter.Text
        ' Rebuilding the paper list selects a matching paper, which in turn updates
        ' DefaultPageSettings.PaperSize through cboPageSize_SelectedValueChanged.
        LoadPrintPaperSize()
        LoadPrintSource()
        ValidateComboPrinter()
    End Sub

    ''' <summary>
    ''' The combo order matches PaperSizes, so SelectedIndex picks the PaperSize object itself
    ''' rather than a name.
    ''' </summary>
    Private Sub cboPageSize_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPaperSize.SelectedValueChanged
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Throw New InvalidOperationException("Uninitialized print document")

        '------------------------------------------------------- business rules
        m_PrintDocument.DefaultPageSettings.PaperSize = m_PrintDocument.PrinterSettings.PaperSizes(cboPaperSize.SelectedIndex)
        LoadPrintPreview()
        ' A page that follows the printer takes the new paper size right away.
        UpdatePageSize()
        ' New paper dimensions can make existing margins overlap or exceed the paper, so all four
        ' are checked again.
        ValidatePrintMargins()
        ValidateComboPrintPaperSize()
    End Sub

    ''' <summary>
    ''' The combo order matches PaperSources, so SelectedIndex picks the source object.
    ''' </summary>
    Private Sub cboSource_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSource.SelectedValueChanged
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Throw New InvalidOperationException("Uninitialized print document")

        '------------------------------------------------------- business rules
        m_PrintDocument.DefaultPageSettings.PaperSource = m_PrintDocument.PrinterSettings.PaperSources(cboSource.SelectedIndex)
        ValidateComboPrintSource()
    End Sub

    ''' <summary>
    ''' Both orientation radios raise this pair of handlers on a change, and each writes its own
    ''' fixed orientation value.
    ''' </summary>
    Private Sub optPrintPortrait_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPrintPortrait.CheckedChanged
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Throw New InvalidOperationException("Uninitialized print document")

        '------------------------------------------------------- business rules
        m_PrintDocument.DefaultPageSettings.Landscape = False
        ' The preview, a page that follows the printer, and the margin limits all depend on the
        ' orientation, so each is refreshed.
        LoadPrintPreview()
        UpdatePageSize()
        ValidatePrintMargins()
    End Sub

    Private Sub optPrintLandscape_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPrintLandscape.CheckedChanged
        '------------------------------------------------------- range checking
        If (m_PrintDocument Is Nothing) Then Throw New InvalidOperationException("Uninitialized print document")

        '------------------------------------------------------- business rules
        m_PrintDocument.DefaultPageSettings.Landscape = True
        LoadPrintPreview()
        UpdatePageSize()
        ValidatePrintMargins()
    End Sub

    ''' <summary>
    ''' The right margin is validated too, because the overlap check for one side depends on the
    ''' opposite side.
    ''' </summary>
    Private Sub txtLeft_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLeft.TextChanged
        Me.ValidatePrintLeftMargin()
        Me.ValidatePrintRightMargin()
    End Sub

    Private Sub txtRight_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRight.TextChanged
        Me.ValidatePrintRightMargin()
        Me.ValidatePrintLeftMargin()
    End Sub

    ''' <summary>
    ''' Top and bottom are validated as a pair for the same reason as left and right.
    ''' </summary>
    Private Sub txtTop_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTop.TextChanged
        Me.ValidatePrintTopMargin()
        Me.ValidatePrintBottomMargin()
    End Sub

    Private Sub txtBottom_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBottom.TextChanged
        Me.ValidatePrintBottomMargin()
        Me.ValidatePrintTopMargin()
    End Sub

#End Region

#Region "Page tab events"

    ''' <summary>
    ''' All three size radios share this handler, so it runs for the radio being unchecked as well
    ''' as for the one being checked.
    ''' </summary>
    Private Sub optSize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSizeAsPrinter.CheckedChanged, optSizePredefined.CheckedChanged, optSizeCustom.CheckedChanged
        '------------------------------------------------------- range checking
        If m_IsLocked Then Return

        ' The unchecked sender returns early inside this call; only the checked one clears its
        ' siblings.
        UncheckSibblingPageSizeOptions(DirectCast(sender, RadioButton))
        ' Recomputes m_PageSize from whichever option is now checked.
        GetSelectedPageSize()
        LoadPagePreview()
        EnablePageOptionControls()
    End Sub

    ''' <summary>
    ''' Only the enabled state of the zoom box depends on these radios; nothing is saved until OK.
    ''' </summary>
    Private Sub optZoom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optZoomTo.CheckedChanged, optZoomFit.CheckedChanged
        EnablePageOptionControls()
    End Sub

    ''' <summary>
    ''' Runs for both radios of a change; ApplyPageOrientationToPageSize does nothing once shape and
    ''' radio agree, so the size is swapped at most once.
    ''' </summary>
    Private Sub optOrientation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPortrait.CheckedChanged, optLandscape.CheckedChanged
        '------------------------------------------------------- range checking
        If (m_IsLocked = True) Then Return
        ApplyPageOrientationToPageSize()
        LoadPagePreview()
        EnablePageOptionControls()
        ' A swap rewrites the custom boxes under the lock, so their values are validated here
        ' instead of in their own handlers.
        If optSizeCustom.Checked = True Then
            IsCustomSizeValid(txtCustomWidth)
            IsCustomSizeValid(txtCustomHeight)
        End If
    End Sub

    ''' <summary>
    ''' Ignored during Load and while sizes are being refilled, when the index is set by code.
    ''' </summary>
    Private Sub cboPredefined_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPredefined.SelectedIndexChanged
        '------------------------------------------------------- range checking
        If (m_IsLocked = True) Then Return

        GetSelectedPageSize()
        LoadPagePreview()
        EnablePageOptionControls()
    End Sub

    ''' <summary>
    ''' An invalid entry leaves m_PageSize unchanged and keeps the error mark that blocks OK.
    ''' </summary>
    Private Sub txtCustomWidth_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCustomWidth.TextChanged
        '------------------------------------------------------- range checking
        If (m_IsLocked = True) OrElse Not IsCustomSizeValid(txtCustomWidth) Then Return

        ' Locked so that the orientation radios changed by LoadPageOrientation do not trigger
        ' optOrientation_CheckedChanged, which would swap the size just typed.
        m_IsLocked = True

        GetSelectedPageSize()
        ' With custom sizes the orientation follows the typed values; for example width 300 and
        ' height 200 check Landscape.
        LoadPageOrientation()
        LoadPagePreview()
        EnablePageOptionControls()

        m_IsLocked = False
    End Sub

    Private Sub txtCustomHeight_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtCustomHeight.TextChanged
        '------------------------------------------------------- range checking
        If (m_IsLocked = True) OrElse Not IsCustomSizeValid(txtCustomHeight) Then Return

        m_IsLocked = True

        GetSelectedPageSize()
        LoadPageOrientation()
        LoadPagePreview()
        EnablePageOptionControls()

        m_IsLocked = False
    End Sub

    ''' <summary>
    ''' Ignored while locked, so zoom values loaded or set by code are not checked here.
    ''' </summary>
    Private Sub cboZoom_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboZoom.TextChanged
        '------------------------------------------------------- range checking
        If m_IsLocked Then Return

        ' An empty box is refilled with "100"; that assignment raises TextChanged again and the
        ' new text is validated there.
        If String.IsNullOrEmpty(cboZoom.Text.Trim) Then
            cboZoom.Text = "100"
            cboZoom.SelectAll()
        End If

        ' Errors are only marked here; IsPageValid reads the mark when OK is pressed.
        If String.IsNullOrEmpty(cboZoom.Text.Trim) Then
            epMain.SetError(cboZoom, "The zoom value cannot be empty.")
        ElseIf Not IsNumeric(cboZoom.Text) Then
            epMain.SetError(cboZoom, "The zoom must be a numeric value.")
        ElseIf Not (CDbl(cboZoom.Text) > 0) Then
            epMain.SetError(cboZoom, "The zoom value must be greater than 0.")
        Else
            epMain.SetError(cboZoom, String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Captures the values that Cancel restores; it runs at load, before any handler changes the
    ''' PrintDocument.
    ''' </summary>
    Private Sub PreservePrinterInitialSettings()
        If Not m_PrintDocument Is Nothing Then
            m_InitPrinterPaperSize = m_PrintDocument.DefaultPageSettings.PaperSize
            m_InitPrinterName = m_PrintDocument.PrinterSettings.PrinterName
            m_InitPrinterLandscape = m_PrintDocument.DefaultPageSettings.Landscape
        End If
    End Sub

    ''' <summary>
    ''' Puts back only the three captured values; a PrintDocument that was absent at load has
    ''' nothing to restore.
    ''' </summary>
    Private Sub RestorePrinterInitialSettings()
        If Not m_PrintDocument Is Nothing Then
            m_PrintDocument.DefaultPageSettings.PaperSize = m_InitPrinterPaperSize
            m_PrintDocument.PrinterSettings.PrinterName = m_InitPrinterName
            m_PrintDocument.DefaultPageSettings.Landscape = m_InitPrinterLandscape
        End If
    End Sub

#End Region

End Class
End Namespace
