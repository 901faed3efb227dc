' Builds the display layout tree for an advanced configuration, starting from a single root view.
' The root holds a vertical stack with a header at 10% and a body at 90%. The body is a stacked
' page viewer with a main, a scenes and a settings page. The main page holds a horizontally
' sliding viewer: it gets one page per display component that yields a viewer, then one page per
' edit component that yields an editor. Each viewer and editor is bound to a value register index
' looked up in ModuleOutput, and every component is created through ComponentManager. BuildLayout
' is the entry point, and the constructor must supply all three dependencies before it is called.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Gpl.SmartSense.Layout.Model.Default
Imports Braretix.Gpl.SmartSense.Layout.Model.Default.Advanced
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Model.Configuration.IP.SmartSense.Compilation.Default
    ''' <summary>
    ''' Holds three dependencies that are assigned once in the constructor and only read afterwards.
    ''' The build methods keep no state between calls; each call creates fresh components through
    ''' ComponentManager.
    ''' </summary>
    Public Class SmartSenseCompilationAdvancedLayoutBuilder
        Implements ISmartSenseCompilationLayoutBuilder

        ''' <summary>
        ''' Exposes the configuration with its advanced type, so the builders can reach
        ''' DisplayComponents, EditComponents and the two timeouts.
        ''' </summary>
        Public ReadOnly Property AdvancedConfig As SmartSenseAdvancedConfigurationResource
            Get
                Return m_AdvancedConfig
            End Get
        End Property

        ''' <summary>
        ''' Satisfies the interface by returning the same object as AdvancedConfig, seen as the base
        ''' configuration type. It is private on the class but still reachable through
        ''' ISmartSenseCompilationLayoutBuilder.
        ''' </summary>
        Private ReadOnly Property Config As SmartSenseConfigurationResource Implements ISmartSenseCompilationLayoutBuilder.Config
            Get
                Return AdvancedConfig
            End Get
        End Property

        ''' <summary>
        ''' Factory for every layout component in the tree, including the pages, stacks, spacers,
        ''' viewers and editors.
        ''' </summary>
        Public ReadOnly Property ComponentManager As SmartSenseLayoutComponentManager Implements ISmartSenseCompilationLayoutBuilder.ComponentManager
            Get
                Return m_ComponentManager
            End Get
        End Property

        ''' <summary>
        ''' Source of ValueRegisters, which turns a configured value into the register index that
        ''' each viewer or editor binding points at.
        ''' </summary>
        Public ReadOnly Property ModuleOutput As SmartSenseModuleCompilationOutput Implements ISmartSenseCompilationLayoutBuilder.ModuleOutput
            Get
                Return m_ModuleOutput
            End Get
        End Property

        ''' <summary>
        ''' None of these fields is checked for Nothing. A missing dependency shows up as a
        ''' NullReferenceException the first time a build method reads it.
        ''' </summary>
        Private m_ModuleOutput As SmartSenseModuleCompilationOutput
        Private m_ComponentManager As SmartSenseLayoutComponentManager
        Private m_AdvancedConfig As SmartSenseAdvancedConfigurationResource

        ''' <summary>
        ''' Only stores the references; no layout work happens until BuildLayout or one of the Build
        ''' methods runs.
        ''' </summary>
        Public Sub New(moduleOutput As SmartSenseModuleCompilationOutput,
                       componentManager As SmartSenseLayoutComponentManager,
                       advancedConfig As SmartSenseAdvancedConfigurationResource)
            m_ModuleOutput = moduleOutput
            m_ComponentManager = componentManager
            m_AdvancedConfig = advancedConfig
        End Sub

        ''' <summary>
        ''' Appends to the layout's existing RootComponents without clearing them, so calling this
        ''' twice on the same layout leaves two separate screen trees in it.
        ''' </summary>
        Public Sub BuildLayout(layout As SmartSenseLayout) Implements ISmartSenseCompilationLayoutBuilder.BuildLayout
            Dim allRootComponents As List(Of SmartSenseLayoutComponent) = BuildViews()
            For Each rootComponent In allRootComponents
                layout.RootComponents.Add(rootComponent)
            Next
        End Sub

        ''' <summary>
        ''' Returns a list that holds exactly one root, the screen built by BuildScreen.
        ''' </summary>
        Public Function BuildViews() As List(Of SmartSenseLayoutComponent)
            Dim allRootComponents As New List(Of SmartSenseLayoutComponent)

            'build screen component that is the root of the whole layout.
            Dim screen As SmartSenseLayoutComponent = BuildScreen()
            allRootComponents.Add(screen)

            Return allRootComponents
        End Function

#Region "Screen"

        ''' <summary>
        ''' Screen structure: a view containing one vertical stack at 100% by 100%, whose children
        ''' are the header and then the body, in that order.
        ''' </summary>
        Public Function BuildScreen() As SmartSenseLayoutComponent
            Dim screen As SmartSenseLayoutView = ComponentManager.CreateComponent(Of SmartSenseLayoutView)

            'We want to always have 1 child in the screen for the header and 1 for the body.
            Dim header, body As ISmartSenseLayoutExtentsRequestable
            Dim screenBodyComponent As SmartSenseLayoutStackContainer = ComponentManager.CreateComponent(Of SmartSenseLayoutStackContainer)
            screenBodyComponent.Orientation.Value = SmartSenseLayoutStackContainerOrientation.Vertical
            screenBodyComponent.RequestedWidth.Value = SmartSenseLayoutExtentHelper.FromPercent(100)
            screenBodyComponent.RequestedHeight.Value = SmartSenseLayoutExtentHelper.FromPercent(100)
            screen.Components.Add(screenBodyComponent)

            ' The header and body are held through ISmartSenseLayoutExtentsRequestable so their
            ' RequestedHeight can be set here by the parent rather than inside their own builders.
            header = BuildScreenHeader()
            ' The two shares are chosen to fill the stack: 10% header plus 90% body makes 100% of
            ' its height.
            header.RequestedHeight.Value = SmartSenseLayoutExtentHelper.FromPercent(10) '10%
            screenBodyComponent.Components.Add(header)

            body = BuildScreenBody()
            body.RequestedHeight.Value = SmartSenseLayoutExtentHelper.FromPercent(90) '90%
            screenBodyComponent.Components.Add(body)

            Return screen
        End Function

        ''' <summary>
        ''' Returns an empty horizontal stack; nothing is added to it here.
        ''' </summary>
        Public Function BuildScreenHeader() As SmartSenseLayoutComponent
            Dim header As SmartSenseLayoutStackContainer = ComponentManager.CreateComponent(Of SmartSenseLayoutStackContainer)
            header.Orientation.Value = SmartSenseLayoutStackContainerOrientation.Horizontal
            Return header
        End Function

        ''' <summary>
        ''' Page viewer in Stacked navigation mode with three children in a fixed order: main,
        ''' scenes, settings.
        ''' </summary>
        Public Function BuildScreenBody() As SmartSenseLayoutComponent
            Dim body As SmartSenseLayoutPageViewer = ComponentManager.CreateComponent(Of SmartSenseLayoutPageViewer)
            body.NavigationMode.Value = SmartSenseLayoutPageViewerNavigationMode.Stacked

            Dim mainPage As SmartSenseLayoutComponent = BuildMainPage()
            Dim scenesPage As SmartSenseLayoutComponent = BuildScenesPage()
            Dim settingsPage As SmartSenseLayoutComponent = BuildSettingsPage()

            body.Components.Add(mainPage)
            body.Components.Add(scenesPage)
            body.Components.Add(settingsPage)

            ' The default page is set only after mainPage has been added to body.Components, so it
            ' refers to a child that the viewer already holds.
            body.DefaultPage.Value.SetPage(mainPage)

            Return body
        End Function

        ''' <summary>
        ''' Page named "main" whose single child is a vertical stack at 100% height. That stack
        ''' holds the header, the sliding body and the footer, in that order.
        ''' </summary>
        Public Function BuildMainPage() As SmartSenseLayoutComponent
            Dim mainPage As SmartSenseLayoutPage = ComponentManager.CreateComponent(Of SmartSenseLayoutPage)
            mainPage.Name.Value = "main"

            Dim globalContainer As SmartSenseLayoutStackContainer = ComponentManager.CreateComponent(Of SmartSenseLayoutStackContainer)
            globalContainer.Orientation.Value = SmartSenseLayoutStackContainerOrientation.Vertical
            globalContainer.RequestedHeight.Value = SmartSenseLayoutExtentHelper.FromPercent(100)
            mainPage.Components.Add(globalContainer)

            'We want to always have 1 child in the screen for the header, 1 for the viewer, 1 for the footer.
            Dim header, body, footer As ISmartSenseLayoutExtentsRequestable

            header = BuildMainPageHeader()
            ' The header takes 30% and the footer 10%, so together they claim 40% of the stack
            ' height.
            header.RequestedHeight.Value = SmartSenseLayoutExtentHelper.FromPercent(30) '30%
            globalContainer.Components.Add(header)

            body = BuildMainPageBody()
            ' The body is the only child of this stack sized by weight instead of by percent.
            body.RequestedHeight.Value = SmartSenseLayoutExtentHelper.FromWeight(1) '1 weight unit
            globalContainer.Components.Add(body)

            footer = BuildMainPageFooter()
            footer.RequestedHeight.Value = SmartSenseLayoutExtentHelper.FromPercent(10) '10%
            globalContainer.Components.Add(footer)

            Return mainPage
        End Function

        Public Function BuildMainPageHeader() As SmartSenseLayoutComponent
            Dim header As SmartSenseLayoutStackContainer = ComponentManager.CreateComponent(Of SmartSenseLayoutStackContainer)
            header.Orientation.Value = SmartSenseLayoutStackContainerOrientation.Horizontal
            Return header
        End Function

        ''' <summary>
        ''' The sliding viewer's children are ordered with every rolling page first and the edit
        ''' pages after them. Each group keeps the order of its configuration list. For example, two
        ''' display components and one edit component give pages 0 and 1 for the displays and page 2
        ''' for the edit component.
        ''' </summary>
        Public Function BuildMainPageBody() As SmartSenseLayoutComponent
            Dim body As SmartSenseLayoutPageViewer = ComponentManager.CreateComponent(Of SmartSenseLayoutPageViewer)
            body.NavigationMode.Value = SmartSenseLayoutPageViewerNavigationMode.HorizontalSlide

            Dim rollingPages As List(Of SmartSenseLayoutPage) = BuildMainPageBodyRollingPages()
            For Each page In rollingPages
                body.Components.Add(page)
            Next

            Dim editionPages As List(Of SmartSenseLayoutPage) = BuildMainPageBodyEditionPages()
            For Each page In editionPages
                body.Components.Add(page)
            Next

            Return body
        End Function

        ''' <summary>
        ''' Two named spacer controls with equal weight 1 each. No other control is placed between
        ''' them.
        ''' </summary>
        Public Function BuildMainPageFooter() As SmartSenseLayoutComponent
            Dim footer As SmartSenseLayoutStackContainer = ComponentManager.CreateComponent(Of SmartSenseLayoutStackContainer)
            footer.Orientation.Value = SmartSenseLayoutStackContainerOrientation.Horizontal

            Dim leftSpacer As SmartSenseLayoutControl = ComponentManager.CreateComponent(Of SmartSenseLayoutControl)
            leftSpacer.Name.Value = "leftSpacer"
            leftSpacer.RequestedWidth.Value = SmartSenseLayoutExtentHelper.FromWeight(1)
            footer.Components.Add(leftSpacer)

            Dim rightSpacer As SmartSenseLayoutControl = ComponentManager.CreateComponent(Of SmartSenseLayoutControl)
            rightSpacer.Name.Value = "rightSpacer"
            rightSpacer.RequestedWidth.Value = SmartSenseLayoutExtentHelper.FromWeight(1)
            footer.Components.Add(rightSpacer)

            Return footer
        End Function

        ''' <summary>
        ''' Makes one page per display component and silently skips any component for which the page
        ''' builder returns Nothing. An empty DisplayComponents list yields an empty list, leaving
        ''' the slider with edit pages only.
        ''' </summary>
        Public Function BuildMainPageBodyRollingPages() As List(Of SmartSenseLayoutPage)
            Dim rollingPages As New List(Of SmartSenseLayoutPage)
            For Each displayComponent As SmartSenseAdvancedComponent In AdvancedConfig.DisplayComponents.Value
                Dim rollingPage As SmartSenseLayoutPage = BuildMainPageBodyRollingPage(displayComponent)
                If rollingPage IsNot Nothing Then
                    rollingPages.Add(rollingPage)
                End If
            Next
            Return rollingPages
        End Function

        ''' <summary>
        ''' Select Case True tests the runtime type of the component, and the first matching case
        ''' wins. A component that matches none of the four types leaves componentControl as
        ''' Nothing, and the method then returns Nothing.
        ''' </summary>
        Public Function BuildMainPageBodyRollingPage(displayComponent As SmartSenseAdvancedComponent) As SmartSenseLayoutPage
            Dim rollingPage As SmartSenseLayoutPage = ComponentManager.CreateComponent(Of SmartSenseLayoutPage)
            Dim componentControl As SmartSenseLayoutControl = Nothing

            Select Case True
                Case TypeOf displayComponent Is SmartSenseSpaceTempDisplayComponent
                    componentControl = BuildMainPageBodyTemperatureViewer(CType(displayComponent, SmartSenseSpaceTempDisplayComponent))
                Case TypeOf displayComponent Is SmartSenseRelativeHumidityDisplayComponent
                    componentControl = BuildMainPageBodyRelativeHumidityViewer(CType(displayComponent, SmartSenseRelativeHumidityDisplayComponent))
                Case TypeOf displayComponent Is SmartSenseCO2LevelDisplayComponent
                    componentControl = BuildMainPageBodyCO2LevelViewer(CType(displayComponent, SmartSenseCO2LevelDisplayComponent))
                Case TypeOf displayComponent Is SmartSenseEnumDisplayComponent
                    componentControl = BuildMainPageBodyEnumerationViewer(CType(displayComponent, SmartSenseEnumDisplayComponent))
            End Select

            'the build*NumericViewer method should return Nothing only if component or unit values are wrong.
            'but since we checked outside, Nothing should not be returned and we do the check just as a safety test.
            If componentControl Is Nothing Then
                Return Nothing
            End If

            ' The page name is derived from the control name: a control named "Zone" produces a
            ' page named "Zone Page". Every rolling page gets the same RollingTimeout from the
            ' configuration.
            rollingPage.Name.Value = componentControl.Name.Value & " Page"
            rollingPage.Timeout.Value = AdvancedConfig.RollingTimeout.Value

            ' The single control is stretched to fill its page in both directions.
            componentControl.RequestedWidth.Value = SmartSenseLayoutExtentHelper.FromPercent(100) '100%
            componentControl.RequestedHeight.Value = SmartSenseLayoutExtentHelper.FromPercent(100) '100%
            rollingPage.Components.Add(componentControl)
            Return rollingPage
        End Function

        ''' <summary>
        ''' Numeric viewer for temperature, with Decimals copied from the component's Precision. In
        ''' DualUnit mode, Units is cast to SmartSenseDualUnit and its own US and SI units are used.
        ''' Every other mode falls back to Fahrenheit for US and Celsius for SI.
        ''' </summary>
        Public Function BuildMainPageBodyTemperatureViewer(temperatureComponent As SmartSenseSpaceTempDisplayComponent) _
                                      As SmartSenseLayoutControl
            Dim tempViewer As SmartSenseGenericNumericViewer = ComponentManager.CreateComponent(Of SmartSenseGenericNumericViewer)
            tempViewer.Alignment.Value = SmartSenseLayoutComponentAlignment.MiddleCenter
            tempViewer.Name.Value = temperatureComponent.Name.Value
            tempViewer.Decimals.Value = temperatureComponent.Precision.Value

            If temperatureComponent.UnitMode.Value = SmartSenseUnitMode.DualUnit Then
                tempViewer.UsUnit.Value = CType(temperatureComponent.Units.Value, SmartSenseDualUnit).UsUnit.Value
                tempViewer.SiUnit.Value = CType(temperatureComponent.Units.Value, SmartSenseDualUnit).SiUnit.Value
            Else
                tempViewer.UsUnit.Value = Network.Data.Units.EngineeringUnits.degreesFahrenheit
                tempViewer.SiUnit.Value = Network.Data.Units.EngineeringUnits.degreesCelsius
            End If

            ' The binding resolves the value behind DisplayValue to its register index in
            ' ModuleOutput, so the viewer reads whichever register that value was compiled into.
            tempViewer.BoundValue.Value = New SmartSenseLayoutValueReference(ModuleOutput.ValueRegisters.GetValueRegisterIndex(temperatureComponent.DisplayValue.Value.GetValue()))

            Return tempViewer
        End Function

        ''' <summary>
        ''' Same pattern as the temperature viewer, but the test is reversed: SingleUnit mode casts
        ''' Units to SmartSenseSingleUnit and uses its ObjectUnit for both the US and SI slots. Any
        ''' other mode uses percent for both.
        ''' </summary>
        Public Function BuildMainPageBodyRelativeHumidityViewer(relativeHumidityComponent As SmartSenseRelativeHumidityDisplayComponent) _
                                      As SmartSenseLayoutControl
            Dim relativeHumidityViewer As SmartSenseGenericNumericViewer = ComponentManager.CreateComponent(Of SmartSenseGenericNumericViewer)
            relativeHumidityViewer.Alignment.Value = SmartSenseLayoutComponentAlignment.MiddleCenter
            relativeHumidityViewer.Name.Value = relativeHumidityComponent.Name.Value
            relativeHumidityViewer.Decimals.Value = relativeHumidityComponent.Precision.Value

            If relativeHumidityComponent.UnitMode.Value = SmartSenseUnitMode.SingleUnit Then
                relativeHumidityViewer.UsUnit.Value = CType(relativeHumidityComponent.Units.Value, SmartSenseSingleUnit).ObjectUnit.Value
                relativeHumidityViewer.SiUnit.Value = CType(relativeHumidityComponent.Units.Value, SmartSenseSingleUnit).ObjectUnit.Value
            Else

                relativeHumidityViewer.UsUnit.Value = Network.Data.Units.EngineeringUnits.percent
                relativeHumidityViewer.SiUnit.Value = Network.Data.Units.EngineeringUnits.percent
            End If

            ' Bound to the register index of the humidity component's DisplayValue.
            relativeHumidityViewer.BoundValue.Value = New SmartSenseLayoutValueReference(ModuleOutput.ValueRegisters.GetValueRegisterIndex(relativeHumidityComponent.DisplayValue.Value.GetValue()))

            Return relativeHumidityViewer
        End Function

        ''' <summary>
        ''' Builds the CO2 viewer the same way as the humidity viewer, except that no Decimals value
        ''' is assigned. SingleUnit mode uses the configured ObjectUnit for both slots; otherwise
        ''' both are parts per million.
        ''' </summary>
        Public Function BuildMainPageBodyCO2LevelViewer(co2LevelComponent As SmartSenseCO2LevelDisplayComponent) _
                                      As SmartSenseLayoutControl
            Dim co2LevelViewer As SmartSenseGenericNumericViewer = ComponentManager.CreateComponent(Of SmartSenseGenericNumericViewer)
            co2LevelViewer.Alignment.Value = SmartSenseLayoutComponentAlignment.MiddleCenter
            co2LevelViewer.Name.Value = co2LevelComponent.Name.Value

            If co2LevelComponent.UnitMode.Value = SmartSenseUnitMode.SingleUnit Then
                co2LevelViewer.UsUnit.Value = CType(co2LevelComponent.Units.Value, SmartSenseSingleUnit).ObjectUnit.Value
                co2LevelViewer.SiUnit.Value = CType(co2LevelComponent.Units.Value, SmartSenseSingleUnit).ObjectUnit.Value
            Else

                co2LevelViewer.UsUnit.Value = Network.Data.Units.EngineeringUnits.partsPerMillion
                co2LevelViewer.SiUnit.Value = Network.Data.Units.EngineeringUnits.partsPerMillion
            End If

            ' Bound to the register index of the CO2 component's DisplayValue.
            co2LevelViewer.BoundValue.Value = New SmartSenseLayoutValueReference(ModuleOutput.ValueRegisters.GetValueRegisterIndex(co2LevelComponent.DisplayValue.Value.GetValue()))

            Return co2LevelViewer
        End Function

        ''' <summary>
        ''' Enumeration viewer with no units or decimals. It binds to the register of
        ''' EnumerationValue and copies the display mode, image set and text position from the
        ''' component. The image set is wrapped in a SmartSenseLayoutImageSetReference rather than
        ''' assigned directly.
        ''' </summary>
        Public Function BuildMainPageBodyEnumerationViewer(enumerationComponent As SmartSenseEnumDisplayComponent) _
                                      As SmartSenseLayoutControl
            Dim enumerationViewer As SmartSenseGenericEnumerationViewer = ComponentManager.CreateComponent(Of SmartSenseGenericEnumerationViewer)
            enumerationViewer.Alignment.Value = SmartSenseLayoutComponentAlignment.MiddleCenter
            enumerationViewer.Name.Value = enumerationComponent.Name.Value
            enumerationViewer.BoundValue.Value = New SmartSenseLayoutValueReference(ModuleOutput.ValueRegisters.GetValueRegisterIndex(enumerationComponent.EnumerationValue.Value.GetValue()))
            enumerationViewer.DiplayMode.Value = enumerationComponent.DisplayMode.Value
            enumerationViewer.ImageSet.Value = New SmartSenseLayoutImageSetReference(enumerationComponent.ImageSet.Value)
            enumerationViewer.TextPosition.Value = enumerationComponent.TextPosition.Value

            Return enumerationViewer
        End Function

        ''' <summary>
        ''' Mirrors the rolling-page loop over EditComponents: a Nothing result from the page
        ''' builder is skipped, and an empty list yields no edit pages.
        ''' </summary>
        Public Function BuildMainPageBodyEditionPages() As List(Of SmartSenseLayoutPage)
            Dim editionPages As New List(Of SmartSenseLayoutPage)
            For Each editComponent As SmartSenseAdvancedComponent In AdvancedConfig.EditComponents.Value
                Dim editPage As SmartSenseLayoutPage = BuildMainPageBodyEditionPage(editComponent)
                If editPage IsNot Nothing Then
                    editionPages.Add(editPage)
                End If
            Next
            Return editionPages
        End Function

        ''' <summary>
        ''' Only SmartSenseSpaceTempEditComponent has a case here, so any other edit component type
        ''' leaves componentControl as Nothing and the method returns Nothing.
        ''' </summary>
        Public Function BuildMainPageBodyEditionPage(editComponent As SmartSenseAdvancedComponent) As SmartSenseLayoutPage
            Dim editPage As SmartSenseLayoutPage = ComponentManager.CreateComponent(Of SmartSenseLayoutPage)
            Dim componentControl As SmartSenseLayoutControl = Nothing

            Select Case True
                Case TypeOf editComponent Is SmartSenseSpaceTempEditComponent
                    componentControl = CType(BuildMainPageBodyTemperatureSetpointEditor(CType(editComponent, SmartSenseSpaceTempEditComponent)), SmartSenseLayoutControl)

                    ' Unlike the rolling pages, the page name and timeout are set inside the case,
                    ' and the timeout comes from EditionTimeout instead of RollingTimeout.
                    editPage.Name.Value = componentControl.Name.Value & " Page"
                    editPage.Timeout.Value = AdvancedConfig.EditionTimeout.Value

            End Select

            'the build*Editor method should return Nothing only if component or unit values are wrong.
            'but since we checked outside, Nothing should not be returned and this test is only a safety net.
            If componentControl Is Nothing Then
                Return Nothing
            End If

            ' The editor fills its page, as the viewers do on rolling pages.
            componentControl.RequestedWidth.Value = SmartSenseLayoutExtentHelper.FromPercent(100) '100%
            componentControl.RequestedHeight.Value = SmartSenseLayoutExtentHelper.FromPercent(100) '100%
            editPage.Components.Add(componentControl)
            Return editPage
        End Function

        ''' <summary>
        ''' Temperature setpoint editor with Decimals and Increment copied from the component. It
        ''' carries two bindings: one to the displayed temperature register and one to the editable
        ''' setpoint register.
        ''' </summary>
        Public Function BuildMainPageBodyTemperatureSetpointEditor(temperatureEditComponent As SmartSenseSpaceTempEditComponent) _
                                      As SmartSenseLayoutComponent
            Dim tempSetpointEditor As SmartSenseTemperatureSetpointEditor = ComponentManager.CreateComponent(Of SmartSenseTemperatureSetpointEditor)
            tempSetpointEditor.Alignment.Value = SmartSenseLayoutComponentAlignment.MiddleCenter
            tempSetpointEditor.Name.Value = temperatureEditComponent.Name.Value
            tempSetpointEditor.Decimals.Value = temperatureEditComponent.Precision.Value
            tempSetpointEditor.Increment.Value = temperatureEditComponent.Increment.Value

            ' DisplayValue and EditValue are resolved separately through ValueRegisters, so the
            ' shown temperature and the edited setpoint can point at different register indices.
            tempSetpointEditor.BoundTemperatureValue.Value = New SmartSenseLayoutValueReference(ModuleOutput.ValueRegisters.GetValueRegisterIndex(temperatureEditComponent.DisplayValue.Value.GetValue()))
            tempSetpointEditor.BoundSetpointValue.Value = New SmartSenseLayoutValueReference(ModuleOutput.ValueRegisters.GetValueRegisterIndex(temperatureEditComponent.EditValue.Value.GetValue()))
            Return tempSetpointEditor
        End Function

        ''' <summary>
        ''' Page named "scenes" with no child components.
        ''' </summary>
        Public Function BuildScenesPage() As SmartSenseLayoutComponent
            Dim scenesPage As SmartSenseLayoutComponent = ComponentManager.CreateComponent(Of SmartSenseLayoutPage)
            scenesPage.Name.Value = "scenes"
            Return scenesPage
        End Function

        ''' <summary>
        ''' Page named "settings" with no child components.
        ''' </summary>
        Public Function BuildSettingsPage() As SmartSenseLayoutComponent
            Dim settingsPage As SmartSenseLayoutComponent = ComponentManager.CreateComponent(Of SmartSenseLayoutPage)
            settingsPage.Name.Value = "settings"
            Return settingsPage
        End Function

#End Region
    End Class

End Namespace
