' A dialog wrapped around an embedded format selector; its properties pass straight through to
' that selector, and it closes with OK when the user clicks OK or picks a format, and with Cancel
' otherwise.
Namespace Lon
	Public Class DrfFormatSelection

		Public Sub New()
			MyBase.New()
			InitializeComponent()
		End Sub

#Region "New properties"

		''' <summary>
		''' Returns or sets the currently selected format.
		''' </summary>
		''' <remarks></remarks>
		Public Property SelectedFormat() As Data.Lon.TypeFormatInfo
			Get
				' No copy is kept here, so the value read after the dialog closes is whatever the
				' selector currently holds.
				Return FormatSelector1.CurrentFormat
			End Get
			Set(ByVal value As Data.Lon.TypeFormatInfo)
				FormatSelector1.CurrentFormat = value
			End Set
		End Property

		''' <summary>
		''' Returns or sets the maximum length of the format selector.
		''' </summary>
		''' <remarks></remarks>
		Public Property MaximumLength As Integer
			Get
				Return FormatSelector1.MaximumLength
			End Get
			Set(ByVal value As Integer)
				FormatSelector1.MaximumLength = value
			End Set
		End Property

#End Region

		Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
			Dialogresult = Windows.Forms.DialogResult.OK
			Me.Close()
		End Sub

		Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
			Dialogresult = Windows.Forms.DialogResult.Cancel
			Me.Close()
		End Sub

		Private Sub FormatSelector1_FormatSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles FormatSelector1.FormatSelected
			' Picking a format confirms the dialog at once, going through the OK handler so the
			' result is set the same way as a button click.
			Me.btnOK.PerformClick()
		End Sub

		Public Sub SetHelpFileContext(ByVal helpFilePath As String, ByVal helpTopicId As String)
			' The help file, navigator and topic are all registered against the form itself, so
			' help requests from the dialog open the given topic.
			Me.HelpProvider1.HelpNamespace = helpFilePath
			Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
			Me.HelpProvider1.SetHelpKeyword(Me, helpTopicId)
			Me.HelpButton = True
		End Sub
	End Class
End Namespace
