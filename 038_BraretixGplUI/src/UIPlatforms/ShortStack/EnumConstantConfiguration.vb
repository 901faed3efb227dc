' Lets the user edit a ShortStack enum constant's initial value. On load, the stored value is
' copied into an integer property. An editor bound to that property is placed in the panel. On
' send, the property is written back to the resource before the base class sends the
' configuration.
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.BuildingObjects
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.LonM3Axm


Namespace UIPlatforms.ShortStack
Public Class EnumConstantConfiguration

    Private Sub EnumConstantConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        Dim res = CType(Me.Resource, ShortStackObjectConstantResource)

        m_EnumValue.Value = CInt(res.Value.Value)

        Dim peConstant As PropertyEditor = Nothing

        ' Limits the editor to -128 through 127. If the format yields no editor, nothing is added
        ' and the loaded value goes back unchanged.
        peConstant = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, CType(Resource, ResourceUsageInfo).ResourceFormat, -128, 127)
        If peConstant IsNot Nothing Then
            peConstant.PropertyName = "Initial Value:"
            peConstant.ObjectToBind = m_EnumValue
            peConstant.InheritObject = False
            Me.ObjectFlowLayoutPanel1.Controls.Add(peConstant)
            peConstant.BringToFront()
            peConstant.Select()
        End If
    End Sub

    ''' <summary>
    ''' The load and send steps share this field; the editor changes it in between.
    ''' </summary>
    Private m_EnumValue As New GenericProperty(Of Integer)(Me, "EnumValue")

    Protected Overrides Sub SendConfigurationToDevice()
        ' The resource is updated before the base call, so the base sees the edited value. The
        ' integer is widened to Double for InitialValue.
        CType(Resource, ShortStackEnumConstantResource).InitialValue.Value = CDbl(m_EnumValue.Value)
        MyBase.SendConfigurationToDevice()
    End Sub
End Class

End Namespace
