' Drives the SmartVue configuration form the way the resource tree opens it, without connecting to
' a controller. The application's private platform field gets an IP platform over a DynamicDevice,
' a SmartVue module resource is created, and a configuration manager made without its constructor
' sets up the module's node so its scene action can be invoked. That action shows a modal form, so
' a WinForms timer fires inside the form's own message loop. The timer reads or changes the form,
' stores what it finds in captured locals, and closes every form but the main window, letting the
' action return so the asserts run after it.
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Platforms.IP
Imports Braretix.Gpl.UI
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Network.Data
Imports Infragistics.Win.UltraWinTree

''' <summary>039's SmartVue configuration form, opened through a SmartVue module's "Configure Scenes..." action: its scenes, limits and filter, and a scene added there.</summary>
Public Class IPSmartVueConfigurationTests

    <Fact>
    Public Sub ConfigureScenesShowsTheModulesScenesLimitsAndFilter()
        ' The main window is shown and messages are pumped before its non-public m_MainUI field is
        ' read for the application.
        Using main As New Forms.Main()
            main.Show()
            Application.DoEvents()
            Dim app = CType(GetType(Forms.Main).GetField("m_MainUI", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), GplApplication)
            app.CreateNewProject(False)
            Dim platform As New IPPlatform(New DynamicDevice(), Nothing)
            ' The platform is set both in the application's private field and in the project, as a
            ' connection sets both.
            GetType(GplApplication).GetField("m_DevicePlatform", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(app, platform) ' as connecting to an IP controller gives it
            app.ProjectManager.Project.SetDevicePlatform(platform)
            Dim resource = CType(app.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(IPSmartVueModuleResource)), IPSmartVueModuleResource)
            ' The resource tree's set-up of a SmartVue module node, on a manager given only its application.
            Dim manager = FormatterServices.GetUninitializedObject(GetType(IPResourceConfigurationManager))
            ' GetUninitializedObject skips every constructor, so only the application field that
            ' the node set-up reads is filled in; all other fields keep their defaults.
            GetType(DisplayableResourceManager).GetField("m_Application", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(manager, app)
            Dim node As New DisplayableResource(Nothing, resource)
            ' SetupSmartVueModuleObject is non-public, so it is invoked by reflection; the node's
            ' ConfigureSmartVueScenes action is looked up by key after it runs.
            GetType(IPResourceConfigurationManager).GetMethod("SetupSmartVueModuleObject", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(manager, {node})

            ' These are filled in by the timer handler inside the modal loop and are read only
            ' after the action has returned.
            Dim sceneNodes As Integer
            Dim scene As SmartVueScene = Nothing
            Dim limitsFollowScene, filterFollowsScene As Boolean
            ' The form is modal: it is looked at and closed from inside its own loop.
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ' The timer is stopped first so the handler runs once, even though its own
                    ' DoEvents calls pump messages past the next interval.
                    timer.Stop()
                    Try
                        ' If the form or its configurator is missing or not unique, Single throws;
                        ' the Finally still closes the forms, so the modal loop ends and the test
                        ' fails instead of hanging.
                        Dim configurator = CType(Application.OpenForms.OfType(Of IPSmartVueConfiguration)().Single().Controls.Find("SmartVueSceneConfigurator1", True).Single(), IPSmartVueSceneConfigurator)
                        sceneNodes = CType(configurator.Controls.Find("utwMenu", True).Single(), UltraTree).Nodes("Scenes").Nodes.Count
                        ' Takes the first scene that has a parent scene, so a top-level section
                        ' scene is never picked.
                        scene = configurator.SceneManager.GetAllScenes().First(Function(s) s.ParentScene IsNot Nothing)
                        ' Each dialog's panel takes the scene's state on load.
                        Using limits As New IPSmartVueLimitsConfiguration With {.Scene = scene}
                            limits.Show()
                            Application.DoEvents()
                            ' This records only whether the box's Enabled matches the flag.
                            ' Together with the later assert that EnableLowLimit is False, it
                            ' means the low-limit box was disabled.
                            limitsFollowScene = limits.Controls.Find("ogbLowLimit", True).Single().Enabled = scene.EnableLowLimit.Value
                        End Using
                        Using filter As New IPSmartVueEnumerationFilterConfiguration With {.Scene = scene}
                            filter.Show()
                            Application.DoEvents()
                            filterFollowsScene = filter.Controls.Find("ogbFilterConfiguration", True).Single().Enabled = scene.EnableEnumerationFilter.Value
                        End Using
                    Finally
                        ' ToList copies the open forms first, because closing a form changes
                        ' Application.OpenForms during the loop; the main window is left for the
                        ' Using to dispose.
                        For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot main).ToList()
                            form.Close()
                        Next
                    End Try
                End Sub
            timer.Start()
            ' Returns only once the timer has closed the modal form.
            node.Actions.Single(Function(a) a.Key = "ConfigureSmartVueScenes").InvokeAction(node)
            timer.Dispose()

            ' A count above zero shows that the menu tree listed scenes under its Scenes node.
            Assert.True(sceneNodes > 0)
            Assert.False(scene.EnableLowLimit.Value)
            Assert.True(limitsFollowScene)
            Assert.True(filterFollowsScene)
        End Using
    End Sub

    <Fact>
    Public Sub ASceneAddedTakesTheDefaultSceneTimeoutOfANewProject()
        Using main As New Forms.Main()
            Dim app = ProjectPrintTests.StartWithNewProject(main)
            Dim platform As New IPPlatform(New DynamicDevice(), Nothing)
            GetType(GplApplication).GetField("m_DevicePlatform", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(app, platform)
            app.ProjectManager.Project.SetDevicePlatform(platform)
            Dim resource = CType(app.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(IPSmartVueModuleResource)), IPSmartVueModuleResource)
            Dim manager = FormatterServices.GetUninitializedObject(GetType(IPResourceConfigurationManager))
            GetType(DisplayableResourceManager).GetField("m_Application", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(manager, app)
            Dim node As New DisplayableResource(Nothing, resource)
            GetType(IPResourceConfigurationManager).GetMethod("SetupSmartVueModuleObject", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(manager, {node})

            Dim added As SmartVueScene = Nothing
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    timer.Stop()
                    Try
                        Dim configurator = CType(Application.OpenForms.OfType(Of IPSmartVueConfiguration)().Single().Controls.Find("SmartVueSceneConfigurator1", True).Single(), IPSmartVueSceneConfigurator)
                        ' The main rolling scenes selected, then the toolbar's Normal Display.
                        Dim parentNode = CType(configurator.Controls.Find("utwMenu", True).Single(), UltraTree).Nodes("Scenes").Nodes.Cast(Of UltraTreeNode)().First(Function(n) CType(n.Tag, SmartVueScene).Section = SmartVueSceneSection.MainRollingScenes)
                        parentNode.Selected = True
                        ' The toolbar manager property and the tool's OnToolClick are both
                        ' non-public, so they are reached by reflection. Firing OnToolClick acts
                        ' as a click on Normal Display with the main rolling scenes node selected.
                        Dim tool = CType(GetType(IPSmartVueSceneConfigurator).GetProperty("utmMain", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(configurator), Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).Tools("NormalDisplay")
                        tool.GetType().GetMethod("OnToolClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tool, Nothing)
                        ' The added scene is taken as the last child of the selected parent scene.
                        added = CType(parentNode.Tag, SmartVueScene).ChildrenScenes.Last()
                    Finally
                        For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot main).ToList()
                            form.Close()
                        Next
                    End Try
                End Sub
            timer.Start()
            node.Actions.Single(Function(a) a.Key = "ConfigureSmartVueScenes").InvokeAction(node)
            timer.Dispose()

            ' Five seconds, as every new scene starts.
            Assert.Equal(SmartVueSceneFunction.NormalDisplay, added.SceneFunction.Value)
            Assert.Equal(5, added.Timeout.Value)
        End Using
    End Sub

End Class
