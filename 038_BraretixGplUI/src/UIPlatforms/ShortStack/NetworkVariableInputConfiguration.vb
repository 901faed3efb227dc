' Configures a ShortStack network variable input resource. The panel's timing group title comes
' from the first network variable's owner and names. Both the enabled state of peCovPeriod and the
' caption of the default-value group follow the input's mode. Load sets the starting state, and
' later mode changes arrive through OnResourcePropertyChanged.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack
Public Class NetworkVariableInputConfiguration
    Inherits ShortStackResourceConfiguration

    Protected Overrides ReadOnly Property AutoChangeMeasurementSystem() As Boolean
        Get
            Return False
        End Get
    End Property

    Private Sub NetworkVariableInputConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        ' Set NV descriptor to group name for all SFP configuration panels
        Dim nvar As INetworkVariable = DirectCast(Me.Resource, ShortStackNetworkVariableResource).GetNetworkVariables()(0)
        ' Only the first network variable is used. With owner "Node1", name "Temp" and
        ' programmatic name "nviTemp", the title is "Node1 - Temp (nviTemp)". When both names are
        ' equal, it is just "Node1 - nviTemp".
        If nvar.ProgrammaticName <> nvar.Name Then
            ogbTimingConfiguration.Text = CType(nvar.Owner, Braretix.Network.Data.RootEntity).ProgrammaticName & " - " & nvar.Name & " (" & nvar.ProgrammaticName & ")"
        Else
            ogbTimingConfiguration.Text = CType(nvar.Owner, Braretix.Network.Data.RootEntity).ProgrammaticName & " - " & nvar.ProgrammaticName
        End If

        ' peCovPeriod stays editable only in StandardNvi mode, the same rule the mode-change
        ' handler applies.
        peCovPeriod.Enabled = DirectCast(Me.Resource, ShortStackNetworkVariableInputResource).Mode.Value = ShortStackNetworkVariableInputMode.StandardNvi
    End Sub

    Protected Overrides Sub OnResourcePropertyChanged(ByVal sender As Object, ByVal e As Braretix.Gpl.Model.Configuration.ResourcePropertyChangedEventArgs)
        MyBase.OnResourcePropertyChanged(sender, e)
        ' The Mode property is matched by reference, so changes to other properties get only the
        ' base handling.
        If e.Property Is DirectCast(Me.Resource, ShortStackNetworkVariableInputResource).Mode Then
            Dim mode As ShortStackNetworkVariableInputMode = CType(e.Property.Value, ShortStackNetworkVariableInputMode)
            ' Any mode not listed here leaves both the caption and the editor as they were.
            Select Case mode
                Case ShortStackNetworkVariableInputMode.StandardNvi
                    ogbDefaultOutput.Text = "Default Value"
                    peCovPeriod.Enabled = True
                Case ShortStackNetworkVariableInputMode.StandardNci, ShortStackNetworkVariableInputMode.ApplicationSpecificNci
                    ogbDefaultOutput.Text = "Initial Value"
                    peCovPeriod.Enabled = False
            End Select
        End If
    End Sub
End Class
End Namespace
