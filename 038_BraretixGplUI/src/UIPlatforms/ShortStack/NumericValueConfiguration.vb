' Lets the user edit the initial value of a ShortStack numeric resource. On load, the default is
' copied into a Single property. An editor generated from the resource's own format is bound to
' that property, and the edited value is written back into the resource before the base class
' sends the configuration.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Namespace UIPlatforms.ShortStack
Public Class NumericValueConfiguration
    Inherits ShortStackResourceConfiguration

    ''' <summary>
    ''' Holds the edited value as a Single, separate from the resource until the configuration is
    ''' sent.
    ''' </summary>
    Private m_NumericValue As New GenericProperty(Of Single)(Me, "NumericValue")

    Private Sub NumericValueConfiguration_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
        Dim numericResource As ShortStackNumericValueResource = CType(Me.Resource, ShortStackNumericValueResource)

        m_NumericValue.Value = CSng(numericResource.DefaultValue.Value)

        Dim sHeader As String = "Program - " + numericResource.OutputVariableName + " (Status)"
        ogbCommon.Text = sHeader

        Me.peCovMinSendTime.CustomUnits = "s"
        Me.peCovPeriod.CustomUnits = "s"

        Dim EditorToAdd As PropertyEditor = Nothing

        ' The resource's format is used as is, with bounds spanning the whole Single range.
        EditorToAdd = EditorGenerator.GenerateEditorFromFormat(Application.ProjectManager.Project, Me.Resource.ResourceFormat, Single.MinValue, Single.MaxValue)

        ' If no editor was generated, the loaded default is written back unchanged on send.
        If EditorToAdd IsNot Nothing Then
            EditorToAdd.PropertyName = "Initial Value:"
            EditorToAdd.ObjectToBind = m_NumericValue
            EditorToAdd.InheritObject = False
            Me.ObjectFlowLayoutPanel1.Controls.Add(EditorToAdd)

            EditorToAdd.BringToFront()
            EditorToAdd.Select()
        End If

    End Sub

    Protected Overrides Sub SendConfigurationToDevice()
        Dim numericResource As ShortStackNumericValueResource = CType(Me.Resource, ShortStackNumericValueResource)
        ' The value is copied back before the base send so the device receives the edited value.
        numericResource.DefaultValue.Value = m_NumericValue.Value
        MyBase.SendConfigurationToDevice()
    End Sub
End Class
End Namespace
