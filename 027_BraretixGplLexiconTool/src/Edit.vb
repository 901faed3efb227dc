''' <summary>
''' Holds an input path and an output path, edited through text boxes or chosen with open and save
''' dialogs, and closes with OK only when both are acceptable: the input file must exist, and an
''' existing output file needs overwrite permission. That permission lives in
''' _OutputFileCanbeOverrided, which three places share. The save dialog sets it when the chosen
''' file already exists, and the OK button sets it after the user answers Yes. Any edit of the
''' output text box clears it. Because assigning OutputPath raises TextChanged and clears the flag,
''' the save handler must set the flag after it assigns the path, never before. GetFilterExtension
''' builds both dialog filters from the current file name. The input is checked only for existence,
''' not for its contents. On Cancel or No the form stays open with DialogResult unchanged.
''' </summary>
Public Class Edit
    Private _OutputFileCanbeOverrided As Boolean

    Public Property InputPath() As String
        Get
            Return Me.TextBoxInputFileName.Text
        End Get
        Set(ByVal value As String)
            Me.TextBoxInputFileName.Text = value
        End Set
    End Property

    Public Property OutputPath() As String
        Get
            Return Me.TextBoxOutputFileName.Text
        End Get
        Set(ByVal value As String)
            Me.TextBoxOutputFileName.Text = value
        End Set
    End Property

    Public Property OutputFileCanbeOverrided() As Boolean
        Get
            Return Me._OutputFileCanbeOverrided
        End Get
        Set(ByVal value As Boolean)
            Me._OutputFileCanbeOverrided = value
        End Set
    End Property

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        If Not CanInputFileBeAccepted() Then
            MessageBox.Show(Me, "Input file must be a valid lexicon Excel file.", "Validation", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If Not CanOutputFileBeAccepted() Then
            If (System.IO.File.Exists(OutputPath) AndAlso (System.Windows.Forms.MessageBox.Show(Me, OutputPath + " already exists." + System.Environment.NewLine + "Do you want to replace it?", "Confirm Save As", System.Windows.Forms.MessageBoxButtons.YesNoCancel, System.Windows.Forms.MessageBoxIcon.Exclamation) = System.Windows.Forms.DialogResult.Yes)) Then
                OutputFileCanbeOverrided = True
            Else
                Return
            End If
        End If

        Me.DialogResult = DialogResult.OK
    End Sub


    Private Sub ButtonInputFileName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonInputFileName.Click
        Using Dialog As New OpenFileDialog
            Dialog.Multiselect = False
            Dialog.CheckFileExists = True
            Dim Extension As String = Me.InputPath
            ' The filter reuses the current file's extension, e.g. "C:\p\a.gfx" gives "gfx" and
            ' the filter "*.gfx". A name without an extension gives the filter "*.*".
            Extension = GetFilterExtension(Extension)
            Dialog.Filter = String.Format("Project Files (*.{0})|*.{0}", Extension)
            If (Not String.IsNullOrEmpty(Me.InputPath) AndAlso System.IO.File.Exists(Me.InputPath)) Then
                Dialog.InitialDirectory = System.IO.Path.GetDirectoryName(Me.InputPath)
            End If

            If (Dialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                Me.InputPath = Dialog.FileName
            End If
        End Using
    End Sub

    Private Sub ButtonOutputName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOutputName.Click
        Using Dialog As New SaveFileDialog
            Dialog.OverwritePrompt = True
            Dialog.CreatePrompt = False
            Dim Extension As String = Me.OutputPath
            ' As for the input, a name without an extension gives the filter "*.*".
            Extension = GetFilterExtension(Extension)
            Dialog.Filter = String.Format("Project Files (*.{0})|*.{0}", Extension)
            Dialog.FileName = Me.OutputPath
            If (Not String.IsNullOrEmpty(Me.OutputPath) AndAlso System.IO.File.Exists(Me.OutputPath)) Then
                Dialog.InitialDirectory = System.IO.Path.GetDirectoryName(Me.OutputPath)
            End If

            If (Dialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                Me.OutputPath = Dialog.FileName
                OutputFileCanbeOverrided = System.IO.File.Exists(Dialog.FileName)
            End If
        End Using
    End Sub

    Private Sub TextBoxOutputFileName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxOutputFileName.TextChanged
        OutputFileCanbeOverrided = False
    End Sub

    ''' <summary>
    ''' The extension of the file name at the end of path, without its dot, or "*" when the name
    ''' has none.
    ''' </summary>
    Private Shared Function GetFilterExtension(ByVal path As String) As String
        Dim fileName As String = path.Substring(path.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        Dim extension As String = If(fileName.Contains("."), fileName.Substring(fileName.LastIndexOf(".") + 1), "")
        If extension.Length = 0 Then extension = "*"
        Return extension
    End Function

    Private Function CanInputFileBeAccepted() As Boolean
        Return System.IO.File.Exists(Me.InputPath)
    End Function

    Private Function CanOutputFileBeAccepted() As Boolean
        If (System.IO.File.Exists(Me.OutputPath)) Then
            Return OutputFileCanbeOverrided
        Else
            Return True
        End If
    End Function
    
End Class
