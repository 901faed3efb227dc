' Lets the user edit an enum value resource's initial value without changing the resource
' directly. On load, the resource's default value is copied into the local integer property
' `m_EnumValue`. A property editor generated from the resource format is bound to that local
' property and placed in the flow panel. When the configuration is sent, the local value is
' written back to the resource's default before the base class sends it, so edits reach the
' resource only through that send.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack

    ''' <summary>
    ''' UI settings dialog box for an Enum List Value Resource
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EnumValueConfiguration

        Private m_EnumValue As New GenericProperty(Of Integer)(Me, "EnumValue")

        Private Sub EnumValueConfiguration_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
            Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
            Dim resource As ShortStackEnumValueResource = DirectCast(Me.Resource, ShortStackEnumValueResource)
            ' The resource's default value is the starting point, so reopening the dialog shows
            ' the last sent value.
            Me.m_EnumValue.Value = CInt(resource.DefaultValue.Value)

            'Set the Groupbox title
            Me.ogbCommon.Text = "Program - " + resource.OutputVariableName + " (Status)"
            'Set the correct custom units
            Me.peCovMinSendTime.CustomUnits = "s"
            Me.peCovPeriod.CustomUnits = "s"
            Dim editor As PropertyEditor = Nothing
            ' The editor is limited to the signed byte range, -128 to 127. If no editor can be
            ' built for the format, nothing is shown and the unchanged default is written back on
            ' send.
            editor = EditorGenerator.GenerateEditorFromFormat(Me.Application.ProjectManager.Project, Me.Resource.ResourceFormat, SByte.MinValue, SByte.MaxValue)
            If editor IsNot Nothing Then
                editor.PropertyName = "Initial Value:"
                ' The editor writes to the local copy rather than to the resource.
                editor.ObjectToBind = m_EnumValue
                editor.InheritObject = False
                Me.ObjectFlowLayoutPanel1.Controls.Add(editor)
                editor.BringToFront()
                editor.Select()
            End If
        End Sub

        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub

        Protected Overrides Sub SendConfigurationToDevice()
            Dim resource As ShortStackEnumValueResource = DirectCast(Me.Resource, ShortStackEnumValueResource)
            ' This must run before the base send so that the send sees the edited default.
            resource.DefaultValue.Value = Me.m_EnumValue.Value
            MyBase.SendConfigurationToDevice()
        End Sub

    End Class

End Namespace
