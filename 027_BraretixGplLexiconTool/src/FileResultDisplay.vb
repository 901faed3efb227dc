' Shows the result of one lexicon conversion as a dialog. The File property must be set before the
' form loads, because the Load handler calls LoadInfo, which reads it. LoadInfo sets a coloured
' status label from the status flags and shows or hides the error panel. It then fills
' RichTextBox1 with coloured, timestamped log lines through LoadFileLogs, AddLog and
' RichTextWriteLine. Finally it fills RichTextBox2 with summary text through LoadSummary. Status
' flags are tested in a fixed order (Failed, Warning, Cancelled), and the first match decides the
' label.
Imports Braretix.Gpl.Conversion.Lexicon

Public Class FileResultDisplay

    ''' <summary>
    ''' Backing field read by every loader. If it is Nothing when the form loads, LoadInfo throws a
    ''' NullReferenceException.
    ''' </summary>
    Private m_File As Conversion.Lexicon.FileInfo
    Public Property File() As Conversion.Lexicon.FileInfo
        Set(ByVal value As Conversion.Lexicon.FileInfo)
            m_File = value
        End Set
        Get
            Return m_File
        End Get
    End Property

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub LoadInfo()

        lblDevicePath.Text = m_File.Name

        Dim taskStatus = m_File.TaskStatus()

        ' Flags are tested bitwise in order. A status of Failed Or Warning shows FAILED, because
        ' Failed is tested first.
        If (taskStatus And LexiconConversionStatus.Failed) > 0 Then

            lblSyncResult.Text = "FAILED"
            lblSyncResult.ForeColor = Color.Red
        ElseIf (taskStatus And LexiconConversionStatus.Warning) > 0 Then

            lblSyncResult.Text = "WARNING"
            lblSyncResult.ForeColor = Color.Orange
        ElseIf (taskStatus And LexiconConversionStatus.Cancelled) > 0 Then

            lblSyncResult.Text = "CANCELLED"
            lblSyncResult.ForeColor = Color.Red
        Else

            ' Reached when none of the three flags is set, including a status of zero.
            lblSyncResult.Text = "SUCCESS"
            lblSyncResult.ForeColor = Color.Green
        End If

        ' The error panel stays visible only when there is a message to put in it.
        If String.IsNullOrEmpty(m_File.GetErrorMessage()) Then
            pnlErrorMessage.Visible = False
        Else
            lblErrorMessage.Text = m_File.GetErrorMessage()
        End If

        lblStartAndEndDate.Text = ""
        Panel3.Visible = False

        ' load logs
        LoadFileLogs(m_File)

        LoadSummary(m_File)
    End Sub

    Private Sub LoadSummary(ByVal file As FileInfo)

        ' An empty statistics list gets a single placeholder line instead of an empty box.
        If file.GetStatisticsInfos().Count = 0 Then
            RichTextBox2.AppendText("Nothing has been executed.")
            Return
        End If

        For Each info As LexiconConversionTaskInfo In file.GetStatisticsInfos()

            ' Only each entry's Value is written, one per line. The key is not used here.
            For Each msg In info.GetSummary()

                RichTextBox2.AppendText(msg.Value)
                RichTextBox2.AppendText(Environment.NewLine)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Uses the same flag order as LoadInfo. Unlike the label there, a status with none of the four
    ''' flags set keeps the default text colour rather than green.
    ''' </summary>
    Private Function GetTextColor(status As LexiconConversionStatus) As Color

        Dim retColor = SystemColors.WindowText

        If (status And LexiconConversionStatus.Failed) > 0 Then

            retColor = Color.Red
        ElseIf (status And LexiconConversionStatus.Warning) > 0 Then

            retColor = Color.Orange
        ElseIf (status And LexiconConversionStatus.Cancelled) > 0 Then

            retColor = Color.Red
        ElseIf (status And LexiconConversionStatus.Success) > 0 Then

            retColor = Color.Green
        End If

        Return retColor
    End Function

    Private Sub LoadFileLogs(ByVal file As FileInfo)

        ' Only entries that are LexiconConversionTaskInfo are logged. Other entries are skipped
        ' silently.
        For Each info As LexiconConversionInfoArgs In file.Infos

            Dim taskInfo = TryCast(info, LexiconConversionTaskInfo)

            If taskInfo IsNot Nothing Then
                AddLog(taskInfo)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes this task's non-empty messages, each coloured by its key's status and stamped with
    ''' this task's date. It then recurses depth-first into the detail infos, so each child's lines
    ''' follow its parent's.
    ''' </summary>
    Private Sub AddLog(info As LexiconConversionTaskInfo)

        For Each msg In info.MessageArrey()
            If Not String.IsNullOrEmpty(msg.Value) Then
                RichTextWriteLine(GetTextColor(msg.Key), info.Date, msg.Value, False)
            End If
        Next

        If info.HaveDetailInfos() Then
            For Each detail In info.GetDetailInfos()
                Me.AddLog(detail)
            Next
        End If
    End Sub

    Private Sub DeviceResultDisplay_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        LoadInfo()
    End Sub

    Private Sub RichTextWriteLine(color As Color, dateValue As DateTime, displayvalue As String, bold As Boolean)
        ' A leading "---> " is split off so it can be coloured on its own. For "---> Done" with
        ' red, the timestamp and "Done" get WindowText and only the arrow is red. Without the
        ' arrow, the prefix is empty and all three parts get the status colour.
        Dim prefix As String = If(displayvalue.StartsWith("---> "), "---> ", "")
        Dim displayMessage As String = If(displayvalue.StartsWith("---> "), displayvalue.Substring("---> ".Length), displayvalue)

        If Me.InvokeRequired Then
            ' Off the UI thread, the call is re-posted with the original displayvalue and returns
            ' at once. The prefix is worked out again on the UI thread.
            Me.FindForm().BeginInvoke(New LexiconNotifier(Sub() RichTextWriteLine(color, dateValue, displayvalue, bold)))
        Else

            ' A message that is exactly a newline becomes a bare blank line with no timestamp.
            If displayMessage = Environment.NewLine Then
                RichTextBox1.AppendText(Environment.NewLine)
                Return
            End If

            Dim valueArray As String() = {String.Format("[{0:yyyy-MM-dd HH:mm:ss}] ", dateValue), prefix, displayMessage}
            Dim defaultTextColor As Color = If(String.IsNullOrEmpty(prefix), color, SystemColors.WindowText)
            Dim colorArray As Color() = {defaultTextColor, color, defaultTextColor}

            If bold Then
                ' Bold entries get an extra blank line before them.
                RichTextBox1.AppendText(Environment.NewLine)
            End If

            For i = 0 To 2

                RichTextBox1.SelectionColor = colorArray(i)
                RichTextBox1.AppendText(valueArray(i))

                ' Select the last characters that can be the new text
                If RichTextBox1.SelectionLength < valueArray(i).Length Then
                    ' Selects the segment just appended so its colour and font can be set
                    ' directly. Math.Max keeps the start from going negative.
                    RichTextBox1.SelectionStart = Math.Max(0, RichTextBox1.TextLength - valueArray(i).Length)
                    RichTextBox1.SelectionLength = valueArray(i).Length

                    ' Set the color
                    RichTextBox1.SelectionColor = colorArray(i)

                    ' Set the font style
                    If bold Then
                        Dim boldFont = New Font(RichTextBox1.Font, FontStyle.Bold)
                        RichTextBox1.SelectionFont = boldFont
                    End If

                    ' Deselect
                    RichTextBox1.SelectionLength = 0
                End If
            Next i

            RichTextBox1.AppendText(Environment.NewLine)

            ' set back the current font ?
            RichTextBox1.SelectionLength = 0
            ' Resets the selection colour so later appends do not inherit the last segment's
            ' colour.
            RichTextBox1.SelectionColor = SystemColors.WindowText

            If bold Then
                RichTextBox1.SelectionFont = New Font(RichTextBox1.Font, FontStyle.Regular)
            End If

            ' Scroll to the bottom of the text in the RichTextBox
            RichTextBox1.ScrollToCaret()
            ' Forces a repaint now, so lines show up while logging is still going on.
            RichTextBox1.Update()
        End If
    End Sub

    ''' <summary>
    ''' Clears the selection, sets the selection font back to regular and scrolls to the caret.
    ''' </summary>
    Private Sub InitializeRichtextBox()

        ' set back the current font ?
        RichTextBox1.SelectionLength = 0
        RichTextBox1.SelectionFont = New Font(RichTextBox1.Font, FontStyle.Regular)

        ' Scroll to the bottom of the text in the RichTextBox
        RichTextBox1.ScrollToCaret()
    End Sub

End Class
