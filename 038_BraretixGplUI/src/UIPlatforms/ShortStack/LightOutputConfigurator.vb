' When the form loads, it builds an editor for each visible light output property in a flow panel
' on the light output tab. It then gives the network period and minimum send time editors a unit
' of seconds and titles the group boxes from the resource's names. Resource must be set before
' Load fires, because DisplayInterface reads it throughout. Layout stays suspended for the whole
' build and resumes at the end.
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Tools

Namespace UIPlatforms.ShortStack
Public Class LightOutputConfigurator

    ''' <summary>
    ''' Must be assigned before the form loads; if it is Nothing, DisplayInterface throws on its
    ''' first access.
    ''' </summary>
    Public Property Resource As ShortStackLightOutputResource

    Private Sub LightOutputConfigurator_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Call DisplayInterface()
    End Sub

    Private Sub DisplayInterface()

        Dim controls() As Control
        Dim lightOutputName As String

        ' Tell the layout logic that things are being updated
        Win.Controls.LayoutLogic.SuspendLayout(Me)

        ' Only properties flagged Visible get an editor; the rest are skipped without creating any
        ' control.
        For Each itemProp As LightAndSunblindPropertyInfo In Resource.LightOutputInfo.LightOutputProperties

            If itemProp.Visible Then

                'Search of oflpLightOutput is recursive. By default, all control are child of Me. 
                'However, when some controls are hidden, children of them try to serach for the controls. So don't search here. it's a preload action.
                controls = tabLightOutput.Controls.Find("oflpLightOutput", True)

                ' Length converts to Boolean here, so editors are created only when at least one
                ' match exists, and each goes into the first match. If no panel is found, the
                ' property is skipped silently.
                If controls.Length Then
                    Select Case itemProp.Type
                        Case LightAndSunblindPropertyType.Numeric
                            ' Of the four editor kinds, only numeric editors receive the project's
                            ' measurement system.
                            ResourceConfiguratorManager.CreateNumericPropertyEditor(itemProp, controls(0), Resource.ResourceManager.Project.MeasurementSystem)
                        Case LightAndSunblindPropertyType.Text
                            ResourceConfiguratorManager.CreateTextPropertyEditor(itemProp, controls(0))
                        Case LightAndSunblindPropertyType.[Enum]
                            ResourceConfiguratorManager.CreateEnumPropertyEditor(itemProp, controls(0))
                        Case LightAndSunblindPropertyType.[Boolean]
                            ResourceConfiguratorManager.CreateBooleanPropertyEditor(itemProp, controls(0))
                        ' Property types not listed above get no editor.
                        Case Else
                    End Select
                End If

            End If

        Next

        ' Set default layout for network query
        npeInputLampValueCovPeriod.CustomUnits = "s"
        npeInputRunHoursCovPeriod.CustomUnits = "s"
        npeOutputLampValueCovMinSendTime.CustomUnits = "s"
        npeOutputLampValueCovPeriod.CustomUnits = "s"
        npeOutputLampValueFeedbackCovMinSendTime.CustomUnits = "s"
        npeOutputLampValueFeedbackCovPeriod.CustomUnits = "s"
        npeOutputRunHoursCovMinSendTime.CustomUnits = "s"
        npeOutputRunHoursCovPeriod.CustomUnits = "s"
        npeCommonCovMinSendTime.CustomUnits = "s"
        npeCommonCovPeriod.CustomUnits = "s"

        ' The outer group box is titled with the description text of the OutputType enum member.
        lightOutputName = EnumTools.GetEnumMemberDescription(GetType(LightAndSunblindOutputType), Resource.OutputType.Value)

        gbLight.Text = lightOutputName

        ' Each title joins LmoName and the variable name with " - "; for example, "L1" and "Lamp"
        ' give "L1 - Lamp".
        ogbInputLampValue.Text = Resource.LmoName & " - " & Resource.InputLampValueName
        ogbOutputLampValueFeedback.Text = Resource.LmoName & " - " & Resource.OutputLampValueFeedbackName
        ogbOutputRunHours.Text = Resource.LmoName & " - " & Resource.OutputRunHoursName
        ogbInputRunHours.Text = Resource.LmoName & " - " & Resource.InputRunHoursName
        ogbOutputLampValue.Text = Resource.LmoName & " - " & Resource.OutputLampValueName
        ' The common status title uses a fixed "Program - " prefix instead of LmoName.
        ogbCommonStatus.Text = "Program - " & Resource.CommonOutputVariableName & " (Common Status)"

        ' Tell the layout logic that we are done updating
        Win.Controls.LayoutLogic.ResumeLayout(Me)

    End Sub

End Class
End Namespace
