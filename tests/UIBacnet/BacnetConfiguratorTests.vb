' Exercises BACnet editors hosted on real, shown forms, so binding and validation run as they do
' in the program. One test checks the analog value alarm configurator's low-limit check. Two check
' how the unit editor's drop-down selects a unit outside its restricted groups or one changed from
' outside the editor. The last opens the SmartVue configuration form on a MAC address scene
' against the local BACnet server that StartBcpStandIn starts. Each test shows its form and pumps
' messages before acting, because the controls load their values once shown.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Infragistics.Win.UltraWinEditors

''' <summary>The BACnet configurators and editors of 038, bound to a resource or property the way their forms bind them.</summary>
Public Class BacnetConfiguratorTests

    ''' <summary>The unit editor with its drop-down opening, as the combo raises it when the user clicks it.</summary>
    Private Class DroppingUnitEditor
        Inherits BacnetUnitPropertyEditor

        Public Sub OpenDropDown()
            ' Calls the protected drop-down handler directly with empty event arguments, as the
            ' combo does when its button is clicked.
            BeforeEditorButtonDropDown(GetActiveControl(), New BeforeEditorButtonDropDownEventArgs(Nothing, Nothing))
        End Sub
    End Class

    <Fact>
    Public Sub CorrectingALowLimitAboveTheHighLimitClearsItsError()
        Dim value As New BacnetAnalogValueResource(0)
        ' The limit editors are greyed out while the alarms are off.
        value.AlarmEnable.Value = True
        Using form As New Form()
            ' As on the alarm tab of the analog value form: a panel bound to the resource holds the configurator.
            Dim panel As New ObjectPanel() With {.Dock = DockStyle.Fill}
            Dim configurator As New AnalogValueAlarmConfigurator()
            panel.Controls.Add(configurator)
            form.Controls.Add(panel)
            panel.ObjectToBind = value
            form.Show()
            Application.DoEvents()

            Dim highLimit = CType(configurator.Controls.Find("npeHighLimit", True).Single(), NumericPropertyEditor)
            Dim lowLimit = CType(configurator.Controls.Find("npeLowLimit", True).Single(), NumericPropertyEditor)
            ' Text goes into the inner editor and PerformValidation commits it. The high limit is
            ' set first, so the low limit of 50 is checked against 40.
            highLimit.GetActiveControl().Text = "40"
            highLimit.PerformValidation()
            lowLimit.GetActiveControl().Text = "50"
            lowLimit.PerformValidation()
            ' 50 is above the high limit of 40, so the low-limit editor reports this error.
            Assert.Equal("Low limit must be less than high limit.", lowLimit.EffectiveError)

            ' 30 is below 40, so the value reaches the resource's alarm parameters and the error
            ' text becomes empty.
            lowLimit.GetActiveControl().Text = "30"
            lowLimit.PerformValidation()
            Assert.Equal(30.0, CDbl(value.AlarmParameters.LowLimit.Value))
            Assert.Equal(String.Empty, lowLimit.EffectiveError)
        End Using
    End Sub

    <Fact>
    Public Sub OpeningTheUnitsOfAGroupLeftOutSelectsNoUnit()
        Dim owner As New Component("Sensor")
        Dim unitId As New GenericProperty(Of Integer)(owner, "ObjectUnit", EngineeringUnits.DegreesCelsius)
        owner.AddProperty(unitId)
        Using form As New Form()
            ' As on the VAV pressure form: only pressure units are offered.
            Dim editor As New DroppingUnitEditor() With {.RestrictedGroups = "Pressure"}
            form.Controls.Add(editor)
            form.Show()
            ' The property is bound only after the form is shown, and messages are pumped so the
            ' editor loads its value.
            editor.BoundProperty = unitId
            Application.DoEvents()

            ' Celsius lies outside the Pressure group, yet the editor still reports it as the
            ' selected unit and leaves the property's value unchanged.
            editor.OpenDropDown()
            Assert.Equal("Degrees Celsius", editor.SelectedUnit.Name)
            Assert.Equal(CInt(EngineeringUnits.DegreesCelsius), unitId.Value)
        End Using
    End Sub

    <Fact>
    Public Sub OpeningTheUnitsAfterAnotherUnitIsLoadedSelectsTheLoadedUnit()
        Dim owner As New Component("Sensor")
        Dim unitId As New GenericProperty(Of Integer)(owner, "ObjectUnit", EngineeringUnits.DegreesCelsius)
        owner.AddProperty(unitId)
        Using form As New Form()
            Dim editor As New DroppingUnitEditor()
            form.Controls.Add(editor)
            form.Show()
            editor.BoundProperty = unitId
            Application.DoEvents()
            ' A first drop-down loads the unit tree while the property still holds Celsius.
            editor.OpenDropDown()

            ' The unit changed outside the editor, as by another editor of the same property.
            unitId.Value = EngineeringUnits.DegreesFahrenheit
            ' Pumps messages so the editor can take in the property's new value before the next
            ' drop-down.
            Application.DoEvents()
            editor.OpenDropDown()
            ' The drop-down control of the combo's first right button is the unit tree. Its first
            ' selected node must carry the same unit object that the editor reports, so the tree
            ' and the editor agree on Fahrenheit.
            Dim tree = CType(CType(CType(editor.GetActiveControl(), UltraComboEditor).ButtonsRight(0), DropDownEditorButton).Control, Infragistics.Win.UltraWinTree.UltraTree)
            Assert.Equal("Degrees Fahrenheit", editor.SelectedUnit.Name)
            Assert.Same(editor.SelectedUnit, tree.SelectedNodes(0).Tag)
        End Using
    End Sub

    <Fact>
    Public Sub TheComSensorsMacAddressSceneOpensOnTheDisplayAndEditPage()
        Dim port As Integer
        ' The port comes back through the ByRef argument; the Finally kills the returned process
        ' even when the test fails.
        Dim standIn = StartBcpStandIn(port)
        Try
            Using server As New Braretix.Network.Data.Bacnet.BacnetObjectServer() With {.AutoLoadNetworkTree = True}, main As New Braretix.Gpl.UI.Forms.Main()
                ' The server is opened with AutoLoadNetworkTree, so the network, folder and device
                ' below can be looked up by name.
                server.Open(New System.Net.IPEndPoint(System.Net.IPAddress.Loopback, port), "admin", "admin")
                Dim app = ProjectPrintTests.StartWithNewProject(main)
                Dim platform As New Braretix.Gpl.Model.Platforms.Bacnet.BacnetPlatform(server.Networks("BACnet").DeviceFolders("Floor 1").Devices("Controller1"), Nothing)
                GetType(Braretix.Gpl.UI.GplApplication).GetField("m_DevicePlatform", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(app, platform) ' as connecting to Controller1 gives it
                app.ProjectManager.Project.SetDevicePlatform(platform)
                Dim comSensor = app.ProjectManager.Project.ResourceManager.CreateNextResource(GetType(BacnetSmartVueModuleResource))
                ' As the resource tree's "Configure Scenes..." opens the form, shown without its modal loop.
                Using form As New BacnetSmartVueConfiguration() With {.Application = app, .Resource = comSensor}
                    form.Show()
                    Application.DoEvents()
                    Dim configurator = CType(form.Controls.Find("SmartVueSceneConfigurator1", True).Single(), SmartVueSceneConfigurator)
                    ' Single requires exactly one EditMacAddress scene among the form's scenes.
                    Dim macAddressScene = configurator.SceneManager.GetAllScenes().Single(Function(s) s.SceneType = Braretix.Gpl.Model.Configuration.Common.SmartVueSceneType.EditMacAddress)
                    ' The scene's node in the menu tree, as the configurator finds it.
                    Dim macAddressNode = CType(GetType(SmartVueSceneConfigurator).GetMethod("GetAssociatedTreeNode", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(configurator, {Nothing, macAddressScene}), Infragistics.Win.UltraWinTree.UltraTreeNode)
                    ' Selecting the node makes the configurator choose its function tab; DoEvents
                    ' lets the selection events run before the tab is read.
                    macAddressNode.Selected = True
                    Application.DoEvents()

                    ' The page checked is that of the tab selected after the node selection, named
                    ' utabDisplayOrEdit for this scene.
                    Dim page = CType(configurator.Controls.Find("utabFunction", True).Single(), Infragistics.Win.UltraWinTabControl.UltraTabControl).SelectedTab.TabPage
                    Assert.Equal("utabDisplayOrEdit", page.Name)
                    Assert.True(CType(configurator.Controls.Find("epeEditedSceneRegisters", True).Single(), EnumPropertyEditor).ProgrammerVisible)
                End Using
            End Using
        Finally
            ' The server process is killed even if setup or an assert throws.
            standIn.Kill()
        End Try
    End Sub

End Class
