' Designer-built configuration control for a timer resource. It always reports a frozen dynamic
' block state and, on load, points its help provider at the application's help file.
#Region " Imports "

Imports Braretix.Gpl.Info
Imports Braretix.Win

#End Region

Namespace UIPlatforms.ShortStack
Public Partial Class TimerConfiguration
    Inherits ShortStackResourceConfiguration

#Region " Public Constructor "
    Public Sub New()

        ' Cet appel est requis par le concepteur.
        Me.InitializeComponent()

    End Sub

#End Region

#Region " - Protected Properties "

    ''' <summary>
    ''' Overrides the base class to return True unconditionally.
    ''' </summary>
    Protected Overrides ReadOnly Property FreezeDynamicBlockState() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region " Private Methods - Control / Events "

    Private Sub TimerConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
    End Sub

#End Region

End Class
End Namespace
