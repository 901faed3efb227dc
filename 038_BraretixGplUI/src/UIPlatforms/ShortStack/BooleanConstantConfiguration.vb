' Lets the user edit the initial value of a boolean constant resource. On load, the resource's
' current value is copied into m_BooleanValue, and a generated property editor bound to that field
' is put in the flow layout panel, so edits change the field and not the resource.
' SendConfigurationToDevice copies the field back into the resource before the base class runs, so
' Load must run first.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Constraints
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Licensing
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Win
Namespace UIPlatforms.ShortStack
Partial Public Class BooleanConstantConfiguration
    Inherits ShortStackResourceConfiguration

    Private m_BooleanValue As New GenericProperty(Of Int32)(Me, "BooleanValue")

    Private Sub BooleanConstantConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()

        Dim c As ShortStackObjectConstantResource = DirectCast(Resource, ShortStackObjectConstantResource)
        m_BooleanValue.Value = DirectCast(c.Value, Braretix.Shared.Properties.ObjectProperty).Value

        Dim ed As PropertyEditor = Nothing
        ' Falls back to a new BooleanFormat when the resource has some other format, so the editor
        ' is still a boolean one.
        If TypeOf (Resource.ResourceFormat) Is BooleanFormat Then
            ed = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, Resource.ResourceFormat, 0, 1)
        Else
            ed = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, New Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat, 0, 1)
        End If

        If ed IsNot Nothing Then

            ed.PropertyName = "Initial Value:"
            ed.ObjectToBind = m_BooleanValue
            ed.InheritObject = False

            ' Set the flow layout panel as the parent of the property editor
            ObjectFlowLayoutPanel1.Controls.Add(ed)

            ' Make the control as wide as its parent
            ed.Width = ObjectFlowLayoutPanel1.Width
            ed.BringToFront()
            ed.Select()
        End If
    End Sub

    Protected Overrides Sub SendConfigurationToDevice()
        ' DirectCast throws if Resource is not a ShortStackBooleanConstantResource, and the copy
        ' comes before the base call so the base class sees the edited value.
        DirectCast(Resource, ShortStackBooleanConstantResource).InitialValue.Value = m_BooleanValue.Value
        MyBase.SendConfigurationToDevice()
    End Sub
End Class
End Namespace
