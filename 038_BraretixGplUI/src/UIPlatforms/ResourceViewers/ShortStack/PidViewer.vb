' Lists PID loop resources in a grid. Their number, name and live value sit beside tuning
' parameters that are bound by property path, some shown in seconds. Initialize registers the
' resource type, the columns and two context menu tools, whose keys must match the strings used in
' OnContextMenuToolClicked and UpdateContextMenuToolsVisibility. The tools are shown only when
' exactly one row is selected, and the trend tool also needs the device to be online. A click is
' sent by key to ConfigureBlock or PidMonitor, each working on the first selected wrapper.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers

Namespace UIPlatforms.ResourceViewers.ShortStack
    Public Class PidViewer
        Inherits ResourceViewGrid

#Region " Viewer implementation "

        Public Overrides ReadOnly Property ViewerName() As String
            Get
                Return "Pid Values"
            End Get
        End Property

        Protected Overrides Sub Initialize()

            Me.SupportedResourceTypes.Add(GetType(ShortStackPidResource))

            Me.ResourceGridColumns.Add(New ResourceNumberGridColumn("Number", Me, "Number"))
            Me.ResourceGridColumns.Add(New NameGridColumn("Name", Me))

            ' The live value is computed by OnGetPidValue rather than bound, and it is not
            ' refreshed from property-change notifications.
            Dim column As CustomTextGridColumn = New CustomTextGridColumn("Value", Me, "Value", AddressOf OnGetPidValue, Nothing)
            column.AutoDisplayWhenAdded = False
            column.RefreshOnPropertyChange = False
            Me.ResourceGridColumns.Add(column)

            ' Each slash-separated path reaches the Value member of one tuning parameter on the
            ' PID resource.
            Me.ResourceGridColumns.Add(New TextDataBoundGridColumn("Proportional Band", Me, "ProportionalBand/Value"))
            ' Time parameters are formatted with seconds as their engineering unit; the plain text
            ' columns show values unformatted.
            Me.ResourceGridColumns.Add(New FormattedTextDataBoundGridColumn("Integral Time", Me, "IntegralTime/Value", New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.enUnitSecs)))
            Me.ResourceGridColumns.Add(New FormattedTextDataBoundGridColumn("Derivative Time", Me, "DerivativeTime/Value", New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.enUnitSecs)))
            Me.ResourceGridColumns.Add(New TextDataBoundGridColumn("Deadband", Me, "DeadBand/Value"))
            Me.ResourceGridColumns.Add(New TextDataBoundGridColumn("Bias", Me, "Bias/Value"))
            Me.ResourceGridColumns.Add(New FormattedTextDataBoundGridColumn("Ramp Time", Me, "RampTime/Value", New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.enUnitSecs)))
            Me.ResourceGridColumns.Add(New FormattedTextDataBoundGridColumn("Saturation Time", Me, "SaturationTime/Value", New EngineeringUnitsFormat(Braretix.Network.Data.Units.EngineeringUnits.enUnitSecs)))
            Me.ResourceGridColumns.Add(New BooleanDataBoundGridColumn("Reverse Action", Me, "ReverseAction/Value"))
            Me.ResourceGridColumns.Add(New BooleanDataBoundGridColumn("Sat. Time Low Limit", Me, "SaturationTimeLowLimitEnable/Value"))
            Me.ResourceGridColumns.Add(New BooleanDataBoundGridColumn("Sat. Time High Limit", Me, "SaturationTimeHighLimitEnable/Value"))

            ' The key "Configure" is the lookup used by the click handler and the visibility
            ' update, so it must stay in step with them.
            Dim tool As Infragistics.Win.UltraWinToolbars.ButtonTool = New Infragistics.Win.UltraWinToolbars.ButtonTool("Configure")
            tool.SharedProps.Caption = "Configure..."
            Me.AddContextMenuItem(tool)

            tool = New Infragistics.Win.UltraWinToolbars.ButtonTool("PidMonitor")
            tool.SharedProps.Caption = "View Trend Log..."
            Me.AddContextMenuItem(tool)
        End Sub

        Private Function OnGetPidValue(ByVal resourceWrapper As ResourceWrapper) As Object

            ' While offline the cell shows a fixed message instead of querying the device.
            If (Not Application.DevicePlatform.DeviceIsOnline) Then

                Return "Device is offline"
            Else
                ' The resource must implement IPresentValueHolder, otherwise the cast throws.
                Return CType(resourceWrapper.Resource, IPresentValueHolder).GetFormattedValue()
            End If

        End Function

        Protected Overrides Sub OnContextMenuToolClicked(ByVal tool As Infragistics.Win.UltraWinToolbars.ToolBase)

            Select Case tool.Key

                Case "Configure"

                    ' Index 0 is reached only when this tool is visible, and that is only when
                    ' exactly one row is selected.
                    Me.ConfigureBlock(Me.SelectedResourceWrappers(0))

                Case "PidMonitor"

                    Me.PidMonitor(CType(Me.SelectedResourceWrappers(0).Resource, ShortStackPidResource))
            End Select

            ' The base handler still runs for every key, so tools it owns keep working.
            MyBase.OnContextMenuToolClicked(tool)
        End Sub

        Protected Sub ConfigureBlock(ByVal wrapper As ResourceWrapper)

            ' The application's UI platform must be the ShortStack platform, or this cast throws.
            Dim resourceUIPlatform As Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackUIPlatform = CType(Application.UIPlatform, Braretix.Gpl.UI.UIPlatforms.ShortStack.ShortStackUIPlatform)
            resourceUIPlatform.ShowResourceConfiguration(New AdvancedConfigurableResource() {wrapper.Resource})
        End Sub

        Protected Sub PidMonitor(ByVal resource As ShortStackPidResource)

            ' The wait cursor covers only building and showing the form; Show returns at once
            ' because the form is modeless.
            Cursor.Current = Cursors.WaitCursor

            Dim conditionFilterForm As PidMonitoringForm = New PidMonitoringForm()
            conditionFilterForm.Application = Me.Application
            conditionFilterForm.PidResource = resource
            conditionFilterForm.PidLoopControlHelper = New Braretix.Gpl.UI.UIPlatforms.ShortStack.PidLoopControlHelper(Me.Application, resource)
            ' The form is added to the platform's list of active forms before it is shown.
            Me.Application.UIPlatform.ActivitedForms.Add(conditionFilterForm)
            conditionFilterForm.Show()

            Cursor.Current = Cursors.Default
        End Sub

        Protected Overrides Sub UpdateContextMenuToolsVisibility()

            Me.GetContextMenuItem("Configure").SharedProps.Visible = Me.SelectedRows.Count = 1
            ' Trend viewing needs both a single selection and an online device, so it stays hidden
            ' while offline.
            Me.GetContextMenuItem("PidMonitor").SharedProps.Visible = Me.SelectedRows.Count = 1 AndAlso Me.Application.DevicePlatform.DeviceIsOnline
            MyBase.UpdateContextMenuToolsVisibility()
        End Sub

#End Region

    End Class
End Namespace
