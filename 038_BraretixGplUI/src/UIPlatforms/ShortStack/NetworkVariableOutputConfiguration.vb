' Sets up the form for a ShortStack output network variable when it loads. The change-of-value
' increment editor is either bounded by the scalar range of the variable's type or hidden. The
' timing group box is titled from the first network variable. Automatic measurement-system
' switching is turned off.
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Fpt

Namespace UIPlatforms.ShortStack
Public Class NetworkVariableOutputConfiguration


    Private Sub NetworkVariableOutputConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        Dim nvResource = CType(Me.Resource, ShortStackNetworkVariableOutputResource)

        ' Only a scalar root node supplies absolute limits. For any other root node, the increment
        ' editor is hidden rather than left unbounded.
        If TypeOf nvResource.Type.TypeRootNode Is Drf.ScalarTreeNode Then
            Dim tn = CType(nvResource.Type.TypeRootNode, Drf.ScalarTreeNode)

            peCovIncrement.MaximumValue = tn.AbsoluteMaximum
            peCovIncrement.MinimumValue = tn.AbsoluteMinimum
        Else
            peCovIncrement.ProgrammerVisible = False
            peCovIncrement.InheritObject = False
        End If

        Dim networkVariable As INetworkVariable
        ' Only the first variable returned is used. An empty result would make this indexing
        ' throw.
        networkVariable = CType(nvResource, ShortStackNetworkVariableResource).GetNetworkVariables()(0)
        ' The programmatic name is added only when it differs from the display name. For example,
        ' owner Node1, name Temperature and programmatic name nvoTemp give "Node1 - Temperature
        ' (nvoTemp)"; if both names are nvoTemp, the title is "Node1 - nvoTemp".
        If networkVariable.ProgrammaticName <> networkVariable.Name Then
            ogbTimingConfiguration.Text = CType(networkVariable.Owner, ILonObject).ProgrammaticName & " - " & networkVariable.Name & " (" & networkVariable.ProgrammaticName & ")"
        Else
            ogbTimingConfiguration.Text = CType(networkVariable.Owner, ILonObject).ProgrammaticName & " - " & networkVariable.ProgrammaticName
        End If
    End Sub

    ''' <summary>
    ''' Do not change the unit system automatically.
    ''' </summary>
    Protected Overrides ReadOnly Property AutoChangeMeasurementSystem() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
End Namespace
