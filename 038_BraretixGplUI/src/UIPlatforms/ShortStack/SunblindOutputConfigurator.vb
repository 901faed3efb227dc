' Builds the sunblind output configuration view when the form loads. Each visible property of the
' resource goes to a translation, rotation or general panel according to its tag. It then gets an
' editor matching its type from the shared configurator manager. Afterwards, fixed editors get
' second units, the three group boxes are captioned with the output type and stacked vertically,
' and the network variable boxes are captioned from resource names. Resource must be assigned
' before Load, because the layout reads it throughout.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls

Namespace UIPlatforms.ShortStack
Public Class SunblindOutputConfigurator

    ''' <summary>
    ''' Dereferenced without a null check during Load, so it has to be set beforehand.
    ''' </summary>
    Public Property Resource As ShortStackSunblindOutputResource

    Private Sub SunblindOutputConfigurator_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        DisplayInterface()
    End Sub

    Private Sub DisplayInterface()
        'Suspend layout to avoid painting during update
        LayoutLogic.SuspendLayout(Me)

        'Add Resource properties
        For Each property_info As LightAndSunblindPropertyInfo In Resource.SunblindOutputInfo.SunblindOutputProperties
            If property_info.Visible Then
                Dim parent_name As String
                ' Tag matching ignores case, so "Translation" and "TRANSLATION" both land here;
                ' any other tag, including Nothing, falls through to the general panel.
                If String.Equals("translation", property_info.Tag, StringComparison.InvariantCultureIgnoreCase) Then
                    parent_name = "oflpTranslation"
                ElseIf String.Equals("rotation", property_info.Tag, StringComparison.InvariantCultureIgnoreCase) Then
                    parent_name = "oflpRotation"
                Else
                    parent_name = "oflpGeneral"
                End If

                ' Find searches nested controls recursively; if the panel is absent, the property
                ' is skipped without an editor.
                Dim parent = tabSunblindOutput.Controls.Find(parent_name, True)
                If parent.Length = 0 Then
                    Continue For
                End If

                ' Property types outside these four cases create no editor.
                Select Case property_info.Type
                    Case LightAndSunblindPropertyType.Numeric
                        ' Numeric editors need the project's measurement system, reached by
                        ' casting the resource to ResourceUsageInfo.
                        Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfiguratorManager.CreateNumericPropertyEditor(property_info, parent(0), CType(Resource, Model.Configuration.ResourceUsageInfo).ResourceManager.Project.MeasurementSystem)
                    Case LightAndSunblindPropertyType.Text
                        Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfiguratorManager.CreateTextPropertyEditor(property_info, parent(0))
                    Case LightAndSunblindPropertyType.[Enum]
                        Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfiguratorManager.CreateEnumPropertyEditor(property_info, parent(0))
                    Case LightAndSunblindPropertyType.Boolean
                        Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfiguratorManager.CreateBooleanPropertyEditor(property_info, parent(0))
                End Select
            End If
        Next property_info

        'Customize
        Me.npeInputSunblindSettingCovPeriod.CustomUnits = "s"
        Me.npeOutputSunblindSettingFwdCovMinSendTime.CustomUnits = "s"
        Me.npeOutputSunblindSettingFwdCovPeriod.CustomUnits = "s"
        Me.npeOutputSunblindStatusCovMinSendTime.CustomUnits = "s"
        Me.npeOutputSunblindStatusCovPeriod.CustomUnits = "s"
        Me.npeCommonCovMinSendTime.CustomUnits = "s"
        Me.npeCommonCovPeriod.CustomUnits = "s"

        'Update sunblind type
        Dim sunblind_output_name As String = EnumTools.GetEnumMemberDescription(GetType(LightAndSunblindOutputType), Resource.OutputType.Value)
        Me.gbTranslation.Text = sunblind_output_name & " - Translation"
        Me.gbRotation.Text = sunblind_output_name & " - Rotation"
        Me.gbGeneral.Text = sunblind_output_name & " - General"

        'Update locations
        Me.gbRotation.Location = New Point(Me.gbRotation.Location.X, Me.gbTranslation.Location.Y + Me.gbTranslation.Height + Me.gbTranslation.Margin.Bottom + Me.gbRotation.Margin.Top)
        ' Chains off rotation's newly computed position, so it must run after the previous line.
        Me.gbGeneral.Location = New Point(Me.gbGeneral.Location.X, Me.gbRotation.Location.Y + Me.gbRotation.Height + Me.gbRotation.Margin.Bottom + Me.gbGeneral.Margin.Top)

        'LonWorks
        Me.ogbInputSblndSet.Text = Resource.LmoName & " - " & Resource.InputSunblindSettingName
        Me.ogbOutputSblndSetFwd.Text = Resource.LmoName & " - " & Resource.OutputSunblindSettingFwdName
        Me.ogbOutputSblndStatus.Text = Resource.LmoName & " - " & Resource.OutputSunblindStatusName
        ' Uses a fixed "Program" prefix instead of LmoName.
        Me.ogbCommonStatus.Text = "Program - " & Resource.CommonOutputVariableName & " (Common Status)"

        'Resume layout 
        LayoutLogic.ResumeLayout(Me)
    End Sub

End Class
End Namespace
