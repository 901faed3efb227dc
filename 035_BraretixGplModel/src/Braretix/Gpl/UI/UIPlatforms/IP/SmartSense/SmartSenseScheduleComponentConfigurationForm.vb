' Edits a SmartSenseScheduleComponent through the inherited generated property editor. The form
' has a minimum size of 480 by 260, sizes itself once the editor is built, and shows a help button
' for a fixed topic ID.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Network.Win.ObjectTree

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
Public Class SmartSenseScheduleComponentConfigurationForm
    Inherits CommonPropertyContainerDynamicUIForm

    Public Property ScheduleComponent() As SmartSenseScheduleComponent
        Get
            Return Container
        End Get
        Set(ByVal value As SmartSenseScheduleComponent)
            Container = value
        End Set
    End Property

    Public Sub New()
        MinimumSize = New System.Drawing.Size(480, 260)
        AutoSizeWhenBuilt = True
    End Sub

    Protected Overrides Sub SetContainer(container As [Shared].Properties.IObjectPropertyContainer)
        ' Nothing is passed through to the base. Any other type raises an ArgumentException naming
        ' both types, so ScheduleComponent can treat Container as that type.
        If container IsNot Nothing AndAlso Not TypeOf container Is SmartSenseScheduleComponent Then
            Throw New ArgumentException(String.Format("Only objects of type {0} can be specified as {1}'s container",
                                               GetType(SmartSenseScheduleComponent).Name,
                                               MyBase.GetType().Name))
        Else
            MyBase.SetContainer(container)
        End If
    End Sub

    ''' <summary>
    ''' Help is set up on every load, with the topic keyword read as a topic ID in the application's
    ''' help file.
    ''' </summary>
    Private Sub SmartSenseScheduleComponentConfigurationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Help Configuration
        HelpProvider1.SetHelpKeyword(Me, "2213")
        HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        HelpProvider1.ShowHelpOnHelpButtonClicked = True
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        HelpButton = True
    End Sub

End Class

End Namespace
