''' <summary>
''' Asks the user to accept that a pre-release build is not for production use. Accepting closes
''' it with DialogResult.OK.
''' </summary>
Public Class DisclaimerWindow

    Private Const DisclaimerFormat As String = "This is a pre-release version of {0}. It is provided for evaluation only and may contain errors. Do not use it on production systems." & vbCrLf & vbCrLf & "Do you accept these terms?"

    Private m_ApplicationName As String

    Public Property ApplicationName As String
        Get
            Return m_ApplicationName
        End Get
        Set(value As String)
            m_ApplicationName = value
            Me.Text = value
            Me.lblDisclaimer.Text = String.Format(DisclaimerFormat, value)
        End Set
    End Property

    Public Property CompanyLogo As Image
        Get
            Return Me.picLogo.Image
        End Get
        Set(value As Image)
            Me.picLogo.Image = value
        End Set
    End Property

End Class
