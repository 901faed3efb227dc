Imports System.ComponentModel
Imports Braretix.Gpl.Conversion.Lexicon

''' <summary>
''' ProgressPage class.
''' </summary>
''' <remarks></remarks>
Public Class ProgressPage
    Implements Win.Wizard.IWizardPage

#Region "Private fields"
    Private m_Wizard As Win.Wizard.WizardManager
    Private m_ProcessDone As Boolean
    Private m_PageMapIcon As System.Drawing.Image
    Private m_LabelText As String = String.Empty
    Private m_LexiconManager As LexiconManager
#End Region

#Region "Ctors dtor"

    ''' <summary>
    ''' Main constructor.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        MyBase.New()

        'This call is required by the Designer.
        InitializeComponent()

    End Sub

#End Region


#Region "Members"

#Region "Private methods"

    ''' <summary>
    ''' Called when process is done with errors.
    ''' </summary>
    ''' <param name="e">An <see cref="Exception"/> object.</param>
    ''' <remarks></remarks>
    Private Sub EndingWithError(e As Exception)

        'do what you have to do if project conversion is not complete
        ' - display conversion logs
        ' - let the user to re-convert 
        '   ....
        m_LabelText = "Finished."


        ' With ProcessingCanceled set the line reads "Failed and cancelled lexicon translation."
        ' or "... creation.". The newline prefix and the bold flag put blank lines before it.
        RichTextWriteLine(Color.Red, Environment.NewLine, "", String.Format("Failed{2} lexicon {1}.", _
         Date.Now, If(Wizard.GetData(Of WizardData).IsTranslateProject, "translation", "creation"), If(LexiconManager.ProcessingCanceled, " and cancelled", "")), True)


        ' The arrow prefix selects the indented form, so the exception message is logged without a
        ' timestamp.
        RichTextWriteLine(Color.Red, " - ----> ", String.Format("{0}", e.Message), "", False)


        PerformProgressStep()

    End Sub

    ''' <summary>
    ''' Called when conversion succeeded.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EndingWithSuccess()

        'do what you have to do if project conversion is complete  
        ' - display conversion logs
        ' - start progress for updating the lexicon
        '   ....
        m_LabelText = "Finished."


        GetColor(LexiconManager.GetTaskStatus() Or LexiconConversionStatus.Success)

        Dim cancel As Boolean = LexiconManager.ProcessingCanceled
        If cancel = False Then
            ' GetColor tests Error, Warning and Canceled before Success. The added Success bit
            ' therefore turns the line green only when the task status has none of them, and a
            ' Warning status still gives orange.
            RichTextWriteLine(GetColor(LexiconManager.GetTaskStatus() Or LexiconConversionStatus.Success), Environment.NewLine, "", String.Format("Finished the lexicon {1}{2}.", _
                                                                                                                                  Date.Now, If(Wizard.GetData(Of WizardData).IsTranslateProject, "translation", "creation"), LexiconManager.GetTextFromStatus(LexiconManager.GetTaskStatus(), " with success")), False)
        Else
            RichTextWriteLine(GetColor(LexiconConversionStatus.Canceled), Environment.NewLine, "", String.Format("Cancelled the lexicon {1}.", _
                                                                                                                                  Date.Now, If(Wizard.GetData(Of WizardData).IsTranslateProject, "translation", "creation")), False)
        End If



        PerformProgressStep()


    End Sub

    ''' <summary>
    ''' Handles info update event.
    ''' </summary>
    ''' <param name="sender">The object which raised the event.</param>
    ''' <param name="e">A <see cref="LexiconConversionInfoArgs"/> object.</param>
    ''' <remarks></remarks>
    Private Sub OnConversionProgressStatus(sender As Object, e As LexiconConversionInfoArgs)
        OnConversionInfoUpdate(e)
    End Sub


    ''' <summary>
    ''' Handles info update event.
    ''' </summary>
    ''' <param name="e">A <see cref="LexiconConversionInfoArgs"/> object.</param>
    ''' <remarks></remarks>
    Private Sub OnConversionInfoUpdate(e As LexiconConversionInfoArgs)
        ' The first matching flag wins, so an event with several flags takes only the earliest
        ' branch. Every event outside the Exit Sub branch advances the bar one step. That includes
        ' SolutionBeginTask, Information with an empty message and unknown types.
        Select Case True
            'GUI UpdateBegin
            'NOT USE
            Case (e.InfoType And LexiconConversionInfoType.SolutionBeginTask) > 0
            Case (e.InfoType And LexiconConversionInfoType.Information) > 0
                If Not String.IsNullOrEmpty(e.Message) Then
                    RichTextWriteLine(GetColor(e.InfoType), "", String.Format("{0}", e.Message), "", False)
                End If
            Case (e.InfoType And LexiconConversionInfoType.NewLineEvent) > 0
                RichTextWriteLine(SystemColors.WindowText, "", Environment.NewLine, "", False)
            Case (e.InfoType And LexiconConversionInfoType.TaskGroupEndEvent) > 0
                m_LabelText = String.Format("{0}...", e.Title)
                RichTextWriteLine(SystemColors.WindowText, "", String.Format("{0}{1}", e.Message, ""), "", True)
            Case (e.InfoType And LexiconConversionInfoType.ExcelFileEvent) > 0
                ' Only the text before the first "||" is logged, and a message without "||" is
                ' logged whole. Message must not be Nothing here, or Split throws.
                Dim messageParts = e.Message.Split(New String() {"||"}, StringSplitOptions.None)
                ' InfoType is passed to the status helpers, so its bits are tested against the
                ' LexiconConversionStatus flags.
                RichTextWriteLine(GetColor(e.InfoType), "", String.Format("{0}{1}", messageParts(0), ""), GetText(e.InfoType), False)
            Case (e.InfoType And LexiconConversionInfoType.ConversionFinishEvent) > 0,
                (e.InfoType And LexiconConversionInfoType.ConversionBeginEvent) > 0,
                (e.InfoType And LexiconConversionInfoType.TaskEndEvent) > 0,
                (e.InfoType And LexiconConversionInfoType.GroupEvent) > 0
                Exit Sub
            Case Else
                'Do nothing
        End Select

        PerformProgressStep()
        'GUI UpdateEnd
    End Sub

    ''' <summary>
    ''' Asks user for validating operation cancellation. 
    ''' </summary>
    ''' <returns>True if it's cancelled or false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function CanCancel() As Boolean Implements Win.Wizard.IWizardPage.CanCancel

        If m_ProcessDone Then
            m_Wizard.GotoNext()
        End If

        ' inform user
        If MessageBox.Show("Are you sure you want to cancel the process?", "Lexicon Tool", MessageBoxButtons.YesNo, _
               MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

            Dim processDone As Boolean = m_ProcessDone
            If Not processDone Then

                ' Run never reads CancellationPending, so this flag is the cancel request the
                ' manager itself sees. It is set before CancelAsync.
                LexiconManager.ProcessingCanceled = True

                ' on supprime le comportement "cancel" du wizard car c'est nous qui décidons
                m_Wizard.RaiseCloseEventOnCancel = False

                'blockage de tous les bouttons pour eviter que l'on puisse revenir sur cette page
                m_Wizard.BlockControlButtons(Win.Wizard.ControlButtons.Cancel Or Win.Wizard.ControlButtons.Previous Or Win.Wizard.ControlButtons.Next)
                ' CancelAsync throws InvalidOperationException unless WorkerSupportsCancellation
                ' is True, as set in the designer.
                BackgroundWorker1.CancelAsync()
                ' Returning True with RaiseCloseEventOnCancel off keeps the wizard open.
                ' RunWorkerCompleted later unblocks Next and Cancel and moves on.
                Return True

                ' else nothing to do, conversion will stop automatically because CancelAsync as been called before!
            End If

        End If

        ' Reached when the user answers No or the run has already finished.
        Return False

    End Function

    ''' <summary>
    ''' Determines if change page function should be called.
    ''' </summary>
    ''' <param name="direction">The <see cref="Wizard.PageChangeDirection"/> desired.</param>
    ''' <returns>True or false.</returns>
    ''' <remarks></remarks>
    Public Function CanChangePage(direction As Win.Wizard.PageChangeDirection) As Boolean Implements Win.Wizard.IWizardPage.CanChangePage
        Return True
    End Function

    ''' <summary>
    ''' Called when we start do run the background action.
    ''' </summary>
    ''' <param name="sender">The object which raised the event.</param>
    ''' <param name="e">A <see cref="DoWorkEventArgs"/> object.</param>
    ''' <remarks></remarks>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' DoWork runs on a pool thread, so everything Run reaches, including the end-of-run log,
        ' goes through the InvokeRequired checks.
        Run()
    End Sub

    ''' <summary>
    ''' Called when background operation execution is done.
    ''' </summary>
    ''' <param name="sender">The object which raised the event.</param>
    ''' <param name="e">A <see cref="RunWorkerCompletedEventArgs"/> object.</param>
    ''' <remarks></remarks>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted

        ' Previous is left blocked, so the user cannot return to this page once the run ends.
        m_Wizard.UnblockControlButtons(Win.Wizard.ControlButtons.Next Or Win.Wizard.ControlButtons.Cancel)

        ' go next page
        m_Wizard.GotoNext()


    End Sub

    ''' <summary>
    ''' Called when progress is reported or updated.
    ''' </summary>
    ''' <param name="sender">The object which raised the event.</param>
    ''' <param name="e">A <see cref="ProgressChangedEventArgs"/> object.</param>
    ''' <remarks></remarks>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        PerformProgressStep()
    End Sub


    ''' <summary>
    ''' The lexicon manager instance.
    ''' </summary>
    Private Property LexiconManager As LexiconManager
        Get
            ' This is Nothing until ShowPage creates it, and InitializeValue and the Yes branch of
            ' CanCancel dereference it.
            Return m_LexiconManager
        End Get
        Set(value As LexiconManager)
            m_LexiconManager = value
        End Set
    End Property

    ''' <summary>
    ''' Actual function which do the project conversion.
    ''' </summary>
    Private Sub Run()

        ' m_ProcessDone is set in Finally on the worker thread before RunWorkerCompleted is
        ' raised, and nothing resets it, so ShowPage never starts a second run.
        Try

            ' Exceptions from the manager are caught here, so the worker completes normally and
            ' RunWorkerCompleted moves on after success, failure and cancel alike.
            LexiconManager.Run()

            EndingWithSuccess()

        Catch ex As Exception
            ' an error occurs during conversion
            EndingWithError(ex)

        Finally
            ' end conversion
            m_ProcessDone = True

        End Try


    End Sub


    ''' <summary>
    ''' Initializes all needed values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeValue(ByVal mode As ProgressBarStyle)

        ' initialize values
        m_LabelText = "Opening Project ..."
        ' The label shows "Preparing ...." until the first step copies m_LabelText into it.
        LabelProgressbar.Text = "Preparing ...."

        ProgressBar1.Style = mode
        ' Maximum is set before Value. With a maximum of 0, Value = 1 throws
        ' ArgumentOutOfRangeException, so the manager must report at least one event.
        ProgressBar1.Maximum = LexiconManager.GetExecutionTaskMaximumEventNumber()
        ProgressBar1.Minimum = 0
        ' The bar starts at 1, and PerformStep stops at Maximum. With Maximum 10 the bar is full
        ' after 9 steps, and further steps change nothing.
        ProgressBar1.Value = 1
        ProgressBar1.Step = 1

        ' Show progress bar    
        ProgressBar1.Show()

        InitializeRichtextBox()
    End Sub


    ''' <summary>
    ''' Updates progress bar step.
    ''' to be called asynchronously.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PerformProgressStep()
        If Me.InvokeRequired Then
            ' BeginInvoke returns at once, and m_LabelText is read only when the queued call runs
            ' on the UI thread, so the label shows the latest value rather than the one current
            ' when the call was queued. FindForm must not be Nothing, so the page has to stay on a
            ' form while the worker runs.
            Me.FindForm.BeginInvoke(Sub() PerformProgressStep())
            Exit Sub
        End If
        LabelProgressbar.Text = m_LabelText
        ProgressBar1.PerformStep()
    End Sub

    ''' <summary>
    ''' Write the text with specified color in the log.
    ''' </summary>
    ''' <param name="color"></param>
    ''' <param name="prefix">The begin text writeLine.</param>
    ''' <param name="text">The text to write.</param>
    ''' <param name="surffixText"></param>
    ''' <param name="bold"></param>

    Private Sub RichTextWriteLine(color As Color, prefix As String, text As String, surffixText As String, _
                                  bold As Boolean)
        If Me.InvokeRequired Then
            Me.FindForm.BeginInvoke(Sub() RichTextWriteLine(color, prefix, text, surffixText, bold))
            Exit Sub
        End If

        ' A text of exactly one newline writes a bare line break and skips the timestamp, prefix
        ' and suffix.
        If (text = Environment.NewLine) Then
            RichTextBox1.AppendText(Environment.NewLine)
            Exit Sub
        End If

        ' This gives "[yyyy-MM-dd HH:mm:ss] text". The ": " is added only when text and suffix are
        ' both non-empty, e.g. "Book.xlsx: " followed by a coloured "warning".
        Dim datePart As String = String.Format("[{0:yyyy-MM-dd HH:mm:ss}] {1}{2}", DateTime.Now, text, If((Not (String.IsNullOrEmpty(surffixText))) AndAlso (Not (String.IsNullOrEmpty(text))), ": ", ""))
        If Not (String.IsNullOrEmpty(prefix)) Then
            If prefix = Environment.NewLine Then
                RichTextBox1.AppendText(Environment.NewLine)
            Else
                ' Any prefix other than a newline drops the timestamp and the ": " separator and
                ' indents the line with a fixed run of spaces instead.
                datePart = String.Format("{0} {1} {2}", "                            ", prefix, text)
            End If
        End If

        ' A bold line without a suffix gets a blank line before it. The newline appended inside
        ' the bold block also leaves one after it.
        If bold AndAlso String.IsNullOrEmpty(surffixText) Then
            RichTextBox1.AppendText(Environment.NewLine)
        End If

        RichTextBox1.SelectionColor = SystemColors.WindowText
        RichTextBox1.AppendText(datePart)
        If RichTextBox1.SelectionLength < datePart.Length Then

            ' AppendText leaves the selection empty, so this condition always holds. The text just
            ' added is reselected by counting back from the end so it can be coloured and made
            ' bold.
            RichTextBox1.SelectionStart = Math.Max(0, RichTextBox1.TextLength - datePart.Length)
            RichTextBox1.SelectionLength = datePart.Length

            RichTextBox1.SelectionColor = SystemColors.WindowText
            If bold Then
                Dim boldFont As System.Drawing.Font = New System.Drawing.Font(RichTextBox1.Font, FontStyle.Bold)
                RichTextBox1.SelectionFont = boldFont
                RichTextBox1.AppendText(Environment.NewLine)
            End If
        End If

        RichTextBox1.SelectionLength = 0

        If Not (String.IsNullOrEmpty(surffixText)) Then
            ' Only the suffix takes the given colour. The timestamped part is always WindowText,
            ' so a call with an empty suffix shows no colour.
            RichTextBox1.SelectionColor = color
            RichTextBox1.AppendText(surffixText)
            If RichTextBox1.SelectionLength < surffixText.Length Then
                RichTextBox1.SelectionStart = Math.Max(0, RichTextBox1.TextLength - surffixText.Length)
                RichTextBox1.SelectionLength = surffixText.Length
                RichTextBox1.SelectionColor = color
                If bold Then
                    Dim boldFont As System.Drawing.Font = New System.Drawing.Font(RichTextBox1.Font, FontStyle.Bold)
                    RichTextBox1.SelectionFont = boldFont
                End If
            End If
        End If
        RichTextBox1.AppendText(Environment.NewLine)
        RichTextBox1.SelectionLength = 0
        RichTextBox1.SelectionColor = SystemColors.WindowText 'sets the color for next AppendText
        If bold Then
            RichTextBox1.SelectionFont = New System.Drawing.Font(RichTextBox1.Font, FontStyle.Regular)
        End If
        ' Keeps the newest line in view and repaints at once instead of waiting for the message
        ' loop.
        RichTextBox1.ScrollToCaret()
        RichTextBox1.Update()

    End Sub

    ''' <summary>
    ''' Will initialize the rtb
    ''' </summary>
    Private Sub InitializeRichtextBox()

        RichTextBox1.SelectionLength = 0
        RichTextBox1.SelectionFont = New System.Drawing.Font(RichTextBox1.Font, FontStyle.Regular)
        RichTextBox1.ScrollToCaret()

    End Sub

    ''' <summary>
    ''' Retrieves color depending of status.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Private Function GetColor(value As LexiconConversionStatus) As Color
        ' Flags are tested in the order Error, Warning, Canceled, Success, and GetText uses the
        ' same order so colour and word agree. With none set the result is WindowText.
        If (value And LexiconConversionStatus.Error) > 0 Then
            Return Color.Red
        End If
        If (value And LexiconConversionStatus.Warning) > 0 Then
            Return Color.Orange
        End If
        If (value And LexiconConversionStatus.Canceled) > 0 Then
            Return Color.Gray
        End If
        If (value And LexiconConversionStatus.Success) > 0 Then
            Return Color.Green
        End If
        Return SystemColors.WindowText
    End Function

    ''' <summary>
    ''' Retrieves text depending of status.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Private Function GetText(value As LexiconConversionStatus) As String
        If (value And LexiconConversionStatus.Error) > 0 Then
            Return "error"
        End If
        If (value And LexiconConversionStatus.Warning) > 0 Then
            Return "warning"
        End If
        If (value And LexiconConversionStatus.Canceled) > 0 Then
            Return "canceled"
        End If
        If (value And LexiconConversionStatus.Success) > 0 Then
            Return "success"
        End If
        ' With no known flag the suffix is empty, so RichTextWriteLine writes neither ": " nor a
        ' coloured part.
        Return ""
    End Function

#End Region

#End Region

#Region "Interfaces.IWizardPage"

    ''' <summary>
    ''' Retrieves if the page can be displayed.
    ''' </summary>
    ''' <value>Always true.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CanBeShown() As Boolean Implements Win.Wizard.IWizardPage.CanBeShown
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Gets the control to display.
    ''' </summary>
    ''' <value>The control which represents the page.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ControlToDisplay() As Control Implements Win.Wizard.IWizardPage.ControlToDisplay
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Gets the page description.
    ''' </summary>
    ''' <value>Page description.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MapDescription() As String Implements Win.Wizard.IWizardPage.MapDescription
        Get
            Return "Processing"
        End Get
    End Property

    ''' <summary>
    ''' Gets the page description.
    ''' </summary>
    ''' <value>Page description.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PageDescription() As String Implements Win.Wizard.IWizardPage.PageDescription
        Get
            ' check wizard type and then prepare the title and description of page
            Return String.Format("Lexicon {0} in progress", If(Wizard.GetData(Of WizardData).IsCreateExcelFile, "creating", "translation"))
        End Get
    End Property

    ''' <summary>
    ''' Gets the page image.
    ''' </summary>
    ''' <value>The page image.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PageImage() As System.Drawing.Image Implements Win.Wizard.IWizardPage.PageImage
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets / sets the page map icon.
    ''' </summary>
    ''' <value>The page map icone.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PageMapIcon() As System.Drawing.Image Implements Win.Wizard.IWizardPage.PageMapIcon
        Get
            Return m_PageMapIcon
        End Get
        Set(value As System.Drawing.Image)
            m_PageMapIcon = value
        End Set
    End Property

    ''' <summary>
    ''' Gets / sets Wizard instance.
    ''' </summary>
    ''' <value>The wizard.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Wizard() As Win.Wizard.WizardManager Implements Win.Wizard.IWizardPage.Wizard
        Get
            Return m_Wizard
        End Get
        Set(value As Win.Wizard.WizardManager)
            m_Wizard = value
        End Set
    End Property

    ''' <summary>
    ''' Called when page is shown.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ShowPage() Implements Win.Wizard.IWizardPage.ShowPage


        ' This guard stops a second run when the page is shown again after the run ends.
        ' RunWorkerAsync would throw while the worker is busy, and Previous and Next are blocked
        ' before the start so the page is not left and re-entered mid-run.
        If Not m_ProcessDone Then

            'wizard data
            Dim data As WizardData = Wizard.GetData(Of WizardData)

            #Region "Begin Conversion"
            data.SelectionClosed = True

            ' The manager must exist before InitializeValue, which reads its event count for the
            ' bar maximum.
            LexiconManager = New LexiconManager(data.GetConversionTasks(), data.ProjectFileInfos, data.LexiconFileInfo)

            ' Stored in the wizard data so the same manager can be reached from there.
            data.LexiconManager = LexiconManager

            ' initialize progress values
            InitializeValue(ProgressBarStyle.Continuous)


            ' register to events
            AddHandler LexiconManager.LexiconConversionStatusUpdate, AddressOf OnConversionProgressStatus

            ' Refresh the form before a   operation.
            FindForm.Update()


            ' Block control buttons
            Wizard.BlockControlButtons(Win.Wizard.ControlButtons.Previous Or Win.Wizard.ControlButtons.Next)

            ' start background conversion process
            BackgroundWorker1.RunWorkerAsync()

            data = Nothing

            #End Region 'Begin Conversion

        End If

    End Sub

#End Region
   
End Class
