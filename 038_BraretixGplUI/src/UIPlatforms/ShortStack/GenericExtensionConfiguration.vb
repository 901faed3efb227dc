' Outside the designer, points the help provider at the application help file, disables the
' extension editor while debugging is active, and fills its item list with one item per registered
' generic extension, built from the extension's id and name.
Imports Braretix.Network
Imports Braretix.Shared
Imports Braretix.Gpl.Model

Namespace UIPlatforms.ShortStack
Public Class GenericExtensionConfiguration

#Region "Constructors"
    Private Sub GenericExtensionConfiguration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

            Me.epeExtensions.Enabled = Not Application.DebugActive

            InitializeComboBox()
        End If
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Appends without clearing, so each call adds another full set of items to the editor.
    ''' </summary>
    Public Sub InitializeComboBox()
        For Each lGenericExtension As Model.Configuration.Common.GenericExtensionInfo In Model.Configuration.Common.GenericExtensionManager.GenericExtensions
            Me.epeExtensions.CustomEnumItems.Add(New Network.Win.CustomEnumItem(lGenericExtension.ExtensionId, lGenericExtension.Name, lGenericExtension.Name))
        Next
    End Sub
#End Region

End Class
End Namespace
