' Lets the user edit the initial value of a ShortStack boolean resource. On load, the resource's
' default value is copied into an integer property. An editor generated from a boolean format,
' bounded to 0..1, is bound to that property and placed in the flow panel. When the configuration
' is sent, the edited value is written back into the resource before the base class sends it, so
' loading must happen before sending.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win

Namespace UIPlatforms.ShortStack
Public Class BooleanValueConfiguration
    Inherits ShortStackResourceConfiguration

    ''' <summary>
    ''' The editor binds to this copy rather than to the resource, so the resource only changes when
    ''' the configuration is sent.
    ''' </summary>
    Private m_BooleanValue As New GenericProperty(Of Integer)(Me, "BooleanValue")

    Private Sub HardwareOutputConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        Dim booleanResource As ShortStackBooleanValueResource = CType(Me.Resource, ShortStackBooleanValueResource)

        m_BooleanValue.Value = CInt(booleanResource.DefaultValue.Value)

        Dim sHeader As String = "Program - " + booleanResource.OutputVariableName + " (Status)"
        ogbCommon.Text = sHeader

        Me.peCovMinSendTime.CustomUnits = "s"
        Me.peCovPeriod.CustomUnits = "s"

        Dim EditorToAdd As PropertyEditor = Nothing

        ' If the resource's own format is not a BooleanFormat, a new BooleanFormat is used
        ' instead, so the editor still offers a boolean value bounded to 0..1.
        If TypeOf Me.Resource.ResourceFormat Is BooleanFormat Then
            EditorToAdd = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, Me.Resource.ResourceFormat, 0, 1)
        Else
            EditorToAdd = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, New BooleanFormat, 0, 1)
        End If

        ' If no editor was generated, nothing is added and the loaded default is written back
        ' unchanged on send.
        If EditorToAdd IsNot Nothing Then
            EditorToAdd.PropertyName = "Initial Value:"
            EditorToAdd.ObjectToBind = m_BooleanValue
            EditorToAdd.InheritObject = False
            Me.ObjectFlowLayoutPanel1.Controls.Add(EditorToAdd)
            EditorToAdd.Width = Me.ObjectFlowLayoutPanel1.Width
            EditorToAdd.BringToFront()
            EditorToAdd.Select()
        End If

    End Sub

    Protected Overrides Sub SendConfigurationToDevice()
        Dim booleanResource As ShortStackBooleanValueResource = CType(Me.Resource, ShortStackBooleanValueResource)
        ' The value is copied back before the base send so the device receives the edited initial
        ' value.
        booleanResource.DefaultValue.Value = m_BooleanValue.Value
        MyBase.SendConfigurationToDevice()
    End Sub
End Class
End Namespace
