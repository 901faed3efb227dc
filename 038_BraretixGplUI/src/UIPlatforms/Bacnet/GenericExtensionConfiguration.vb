' Runs only at run time, not in the designer: when the form loads, it points the help provider at
' the application help file and fills the epeExtensions picker with one item per registered
' generic extension.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Win
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.Bacnet
Public Class GenericExtensionConfiguration
    Private Sub GenericExtensionConfiguration_Load(sender As Object, e As EventArgs) Handles Me.Load
        If DesignMode = False Then
            HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
            epeExtensions.Enabled = Not Application.DebugActive
            InitializeComboBox()
        End If

    End Sub

    Public Sub InitializeComboBox()
        For Each GenericExtension As GenericExtensionInfo In GenericExtensionManager.GenericExtensions
            ' Items are appended without clearing, so a second call lists each extension twice;
            ' the extension id goes first and the name is passed for both remaining arguments.
            Me.epeExtensions.CustomEnumItems.Add(New CustomEnumItem(GenericExtension.ExtensionId, GenericExtension.Name, GenericExtension.Name))
        Next

    End Sub
End Class
End Namespace
