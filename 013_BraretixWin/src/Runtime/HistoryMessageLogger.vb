' Collects log messages and exceptions in a list window that keeps a history and can export it to
' a text or CSV file. LogError and LogMessage can be called from any thread. They do no UI work
' themselves: they queue OnLogError or OnLogMessage onto the form's thread with BeginInvoke. Each
' of those builds one list row, and the row's Tag keeps the full record for the detail viewers.
' Closing the window only hides it, so the list and the window handle survive for later entries.
Imports System.Reflection
Imports System.Diagnostics
Imports System.Text
Imports Braretix.Shared.Runtime
Imports Braretix.Win.Controls

Namespace Runtime
Public Class HistoryMessageLogger
    Implements IMessageLogger
    Implements IExceptionLogger

#Region " Declarations "

  Private Delegate Sub OnLogErrorCallback(ByVal ex As Exception, ByVal isUnhandled As Boolean, ByVal isTerminating As Boolean, ByVal extraMessage As String, ByVal includeExceptionMessage As Boolean)
  Private Delegate Sub OnLogMessageCallback(ByVal message As String, ByVal title As String, ByVal severity As MessageSeverity)

#End Region

#Region " Constructors "

  ''' <summary>
  ''' The window handle is created up front because BeginInvoke needs one, so entries logged before
  ''' the form is first shown still reach the list. The list is then sorted descending by its first
  ''' column, the timestamp column.
  ''' </summary>
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

    Me.CreateHandle()
    lvwMessages.SortColumn(0, Braretix.Win.Controls.ColumnSortOrder.Descending, True)
  End Sub

#End Region

#Region " Public Properties "

  Private ReadOnly Property IsBackgroundLogger As Boolean Implements ILogger.IsBackgroundLogger
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Shadows Form.Enabled for ILogger. It always reads False and ignores assignments, so toggling
  ''' the logger never disables the form itself.
  ''' </summary>
  Public Shadows Property Enabled As Boolean Implements ILogger.Enabled
    Get
      Return False
    End Get
    Set(ByVal value As Boolean)
    End Set
  End Property

#End Region

#Region " IExceptionLogger "

  ''' <summary>
  ''' Interface entry point. It passes True for isLegacyLogger, so the exception's Message is
  ''' appended to extraMessage in the row text.
  ''' </summary>
  Public Overloads Sub LogError(ByVal ex As Exception, ByVal isUnhandled As Boolean, ByVal isTerminating As Boolean, ByVal extraMessage As String) Implements IExceptionLogger.LogError
    LogError(ex, isUnhandled, isTerminating, extraMessage, True)
  End Sub

  ''' <summary>
  ''' BeginInvoke returns without waiting for the row to be added. A disposed form or a process that
  ''' is shutting down is skipped, because the entry could no longer be shown.
  ''' </summary>
  Public Overloads Sub LogError(ByVal ex As Exception, ByVal isUnhandled As Boolean, ByVal isTerminating As Boolean, ByVal extraMessage As String, ByVal isLegacyLogger As Boolean)
    If Not Me.IsDisposed Then
      If (Environment.HasShutdownStarted) Then
        ' Application is being shut down, do not attempt to log anything.
        Return
      End If
      Me.BeginInvoke(New OnLogErrorCallback(AddressOf OnLogError), New Object() {ex, isUnhandled, isTerminating, extraMessage, isLegacyLogger})
    End If
  End Sub

  ''' <summary>
  ''' Runs on the UI thread. The state checks are repeated because the form may have been disposed,
  ''' or shutdown begun, between queuing and running.
  ''' </summary>
  Private Sub OnLogError(ByVal ex As Exception, ByVal isUnhandled As Boolean, ByVal isTerminating As Boolean, ByVal extraMessage As String, ByVal isLegacyLogger As Boolean)
    If Not Me.IsDisposed Then
      If (Environment.HasShutdownStarted) Then
        ' Application is being shut down, do not attempt to log anything.
        Return
      End If

      Dim innermostException As Exception = ex

      ' The first column shows the short date and time. The exact DateTime goes into the
      ' sub-item's Tag, and the whole ExceptionInfo goes into the item's Tag for the viewer.
      Dim lvwItem As New ListViewItem(String.Format("{0} {1}", FormatDateTime(DateTime.Now, DateFormat.ShortDate), FormatDateTime(DateTime.Now, DateFormat.ShortTime)))
      lvwItem.Tag = New ExceptionInfo(ex, DateTime.Now, extraMessage, isLegacyLogger)
      lvwItem.SubItems(0).Tag = DateTime.Now
      ' With isLegacyLogger True, an extraMessage of "Load failed: " and an exception message of
      ' "File not found" give "Load failed: File not found". Otherwise only extraMessage is shown.
      lvwItem.SubItems.Add(extraMessage & If(isLegacyLogger, innermostException.Message, String.Empty))

      Dim sourceMethodName As String
      Dim st As StackTrace = New StackTrace(innermostException)

      st = New StackTrace(innermostException)

      ' Frame 0 of an exception's stack trace is the method that threw it, which yields text like
      ' "Namespace.Type.Method". An exception that was never thrown has no frames, so its Source
      ' is used instead.
      If (st.FrameCount > 0) Then
        Dim sf As StackFrame = st.GetFrame(0)
        sourceMethodName = sf.GetMethod().DeclaringType.ToString() + "." + sf.GetMethod().Name
      Else
        sourceMethodName = innermostException.Source
      End If
      lvwItem.SubItems.Add(sourceMethodName)

      ' Errors always take image index 2, whatever their cause.
      lvwItem.ImageIndex = 2
      lvwMessages.Items.Add(lvwItem)
      lvwItem.Selected = True
      lvwItem.EnsureVisible()
      ' Unlike plain messages, an error always brings the window up, restoring it from minimized
      ' and activating it.
      Me.Show()
      If Me.WindowState = FormWindowState.Minimized Then
        Me.WindowState = FormWindowState.Normal
      End If
      Me.Activate()
    End If
  End Sub


#End Region

#Region " IMessageLogger "
  ''' <summary>
  ''' Queues OnLogMessage onto the form's thread, skipping a disposed form and shutdown just as
  ''' LogError does.
  ''' </summary>
  Public Sub LogMessage(ByVal message As String, ByVal title As String, ByVal severity As MessageSeverity) Implements IMessageLogger.LogMessage
    If Not Me.IsDisposed Then
      If (Environment.HasShutdownStarted) Then
        ' Application is being shut down, do not attempt to log anything.
        Return
      End If
      Me.BeginInvoke(New OnLogMessageCallback(AddressOf OnLogMessage), New Object() {message, title, severity})
    End If
  End Sub

  Private Sub OnLogMessage(ByVal message As String, ByVal title As String, ByVal severity As MessageSeverity)
    If Not Me.IsDisposed Then
      If (Environment.HasShutdownStarted) Then
        ' Application is being shut down, do not attempt to log anything.
        Return
      End If
      Dim lvwItem As New ListViewItem(String.Format("{0} {1}", FormatDateTime(DateTime.Now, DateFormat.ShortDate), FormatDateTime(DateTime.Now, DateFormat.ShortTime)))
      ' MessageInfo takes the title before the message, the reverse of the column order below.
      lvwItem.Tag = New MessageInfo(title, message, severity, DateTime.Now)
      lvwItem.SubItems(0).Tag = DateTime.Now
      lvwItem.SubItems.Add(message)
      lvwItem.SubItems.Add(title)
      ' The severity's numeric value picks the image, so the list's images must be ordered to
      ' match MessageSeverity.
      lvwItem.ImageIndex = CInt(severity)
      lvwMessages.Items.Add(lvwItem)
      lvwItem.Selected = True
      lvwItem.EnsureVisible()

      ' Plain messages raise the window only when the automatic-show box is ticked. The entry is
      ' recorded either way.
      If chkShowAutomatically.Checked Then
        Me.Show()
        Me.BringToFront()
        Me.Update()
      End If
    End If
  End Sub

#End Region

#Region " Window Events "
  ''' <summary>
  ''' Cancelling the close keeps the form alive. A real close would dispose it, and after that every
  ''' log call would be dropped by the IsDisposed checks.
  ''' </summary>
  Private Sub HistoryMessageLogger_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    e.Cancel = True
    Me.Hide()
  End Sub
#End Region

#Region " Button Events "


  Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
    Me.Hide()
  End Sub

  ''' <summary>
  ''' Clearing removes the selection, so the Info button is disabled explicitly.
  ''' </summary>
  Private Sub btnClear_Click(sender As System.Object, e As System.EventArgs) Handles btnClear.Click
    lvwMessages.Items.Clear()
    btnInfo.Enabled = False
  End Sub

  Private Sub btnSaveToFile_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveToFile.Click
    If (sfdFile.ShowDialog() <> Windows.Forms.DialogResult.OK) Then Return
    Me.SaveListToFile(sfdFile.FileName)
  End Sub
#End Region

#Region " Controls Events "

#Region " lvwMessages "
  ''' <summary>
  ''' Reuses the Info button's handler, so double-clicking and the button open the same viewer.
  ''' </summary>
  Private Sub lvwMessages_DoubleClick(sender As Object, e As System.EventArgs) Handles lvwMessages.DoubleClick
    If lvwMessages.SelectedItems.Count > 0 Then
      btnInfo.PerformClick()
    End If
  End Sub

  ''' <summary>
  ''' The Info button is enabled only while the first selected row carries a MessageInfo record in
  ''' its Tag.
  ''' </summary>
  Private Sub lvwMessages_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lvwMessages.SelectedIndexChanged
    If lvwMessages.SelectedItems.Count = 0 Then
      btnInfo.Enabled = False
    ElseIf TypeOf lvwMessages.SelectedItems(0).Tag Is MessageInfo Then
      btnInfo.Enabled = True
    Else
      btnInfo.Enabled = False
    End If
  End Sub
#End Region

#Region " btnInfo "
  Private Sub btnInfo_Click(sender As Object, e As System.EventArgs) Handles btnInfo.Click
    If lvwMessages.SelectedItems.Count = 0 Then
      Return
    End If

    ' Exception records get the exception viewer and other records get the message viewer. Each
    ' modal viewer is disposed after ShowDialog returns, because closing a modal dialog does not
    ' dispose it.
    Dim selectedInfo As MessageInfo = DirectCast(lvwMessages.SelectedItems(0).Tag, MessageInfo)
    If TypeOf selectedInfo Is ExceptionInfo Then
      Dim figViewer As New ExceptionInfoViewer()
      figViewer.ExceptionInfo = DirectCast(selectedInfo, ExceptionInfo)
      figViewer.ShowDialog()
      figViewer.Dispose()
    Else
      Dim infoViewer As New MessageInfoViewer()
      infoViewer.MessageInfo = selectedInfo
      infoViewer.ShowDialog()
      infoViewer.Dispose()
    End If
  End Sub
#End Region


#End Region


#Region "save to file"
  ''' <summary>
  ''' Writes every row as one line, with its sub-items joined by the separator. The file is
  ''' overwritten, and a write failure is reported in a message box rather than thrown.
  ''' </summary>
  Private Sub SaveListToFile(ByVal fileName As String)
    Dim textToSave As StringBuilder = New StringBuilder()

    Dim separator As String
    ' The extension check ignores case. ".csv" gets commas, while ".txt" and any other name get
    ' tabs.
    If (fileName.ToLower().EndsWith(".txt")) Then
      separator = Chr(9)
    ElseIf (fileName.ToLower().EndsWith(".csv")) Then
      separator = ","
    Else
      separator = Chr(9)
    End If

    For Each lvwItem As ListViewItem In lvwMessages.Items
      For Each lvwSubItem As ListViewItem.ListViewSubItem In lvwItem.SubItems
        ' In CSV mode, a field holding a comma, quote or line break is wrapped in quotes with
        ' inner quotes doubled: He said "hi" becomes "He said ""hi""". Tab output is written
        ' unquoted.
        If separator = "," AndAlso lvwSubItem.Text.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
          textToSave.Append("""" & lvwSubItem.Text.Replace("""", """""") & """")
        Else
          textToSave.Append(lvwSubItem.Text)
        End If
        ' Comparing by reference with the last sub-item puts separators only between fields, never
        ' at the end of a line.
        If lvwSubItem IsNot lvwItem.SubItems(lvwItem.SubItems.Count - 1) Then textToSave.Append(separator)
      Next
      textToSave.Append(vbNewLine)
    Next

    Try
      My.Computer.FileSystem.WriteAllText(fileName, textToSave.ToString(), False)
    Catch ex As Exception
      MessageBox.Show(My.Resources.HistoryMessageLogger_SaveFileError, My.Resources.HistoryMessageLogger_SaveFileError_Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

#End Region

End Class
End Namespace
