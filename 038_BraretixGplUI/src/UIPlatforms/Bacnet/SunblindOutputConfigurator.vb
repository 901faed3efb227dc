' Builds a sunblind output configuration panel from a BACnet sunblind output resource when the
' control loads. The Load handler calls DisplayInterface, which walks the resource's visible
' properties, sends each to the translation, rotation or general container according to its tag,
' and asks the shared configurator manager for an editor matching its type. It then titles the
' group boxes with the output type's description and stacks them vertically. Resource must be set
' before the control loads, because everything is read from it at that point.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Shared.Tools
Imports WinControls = Braretix.Win.Controls

Namespace UIPlatforms.Bacnet
Public Class SunblindOutputConfigurator

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

    Private _Resource As BacnetSunblindOutputResource

    ''' <summary>
    ''' DisplayInterface runs only from Load, so setting this after loading does not rebuild the
    ''' editors.
    ''' </summary>
    Public Property Resource As BacnetSunblindOutputResource
        Get
            Return _Resource
        End Get
        Set(value As BacnetSunblindOutputResource)
            _Resource = value
        End Set
    End Property

    Private Sub SunblindOutputConfigurator_Load(sender As Object, e As EventArgs) Handles Me.Load
        DisplayInterface()
    End Sub

    Private Sub DisplayInterface()

        ' Layout is suspended while editors are added and boxes are moved, and resumed at the end
        ' so the panel lays out once.
        WinControls.LayoutLogic.SuspendLayout(Me)

        For Each lightAndSunblindPropertyInfo In Resource.SunblindOutputInfo.SunblindOutputProperties

            If lightAndSunblindPropertyInfo.Visible Then
                Dim containerName As String

                ' Tags are compared ignoring case, so "Rotation" and "ROTATION" both go to the
                ' rotation container, and any other tag falls to the general container.
                If String.Equals("translation", lightAndSunblindPropertyInfo.Tag, StringComparison.InvariantCultureIgnoreCase) Then
                    containerName = "oflpTranslation"
                ElseIf String.Equals("rotation", lightAndSunblindPropertyInfo.Tag, StringComparison.InvariantCultureIgnoreCase) Then
                    containerName = "oflpRotation"
                Else
                    containerName = "oflpGeneral"
                End If

                ' The search goes recursively through the tab's nested controls, and the first
                ' match receives the editor.
                Dim parents = tabSunblindOutput.Controls.Find(containerName, True)

                ' A nonzero length converts to True, so a property whose container is not found is
                ' skipped without error.
                If parents.Length Then

                    Select Case lightAndSunblindPropertyInfo.Type
                        Case Model.Configuration.Common.LightAndSunblindPropertyType.Boolean
                            Common.ResourceConfiguratorManager.CreateBooleanPropertyEditor(lightAndSunblindPropertyInfo, parents(0))

                        Case Model.Configuration.Common.LightAndSunblindPropertyType.[Enum]
                            Common.ResourceConfiguratorManager.CreateEnumPropertyEditor(lightAndSunblindPropertyInfo, parents(0))

                        Case Model.Configuration.Common.LightAndSunblindPropertyType.Text
                            Common.ResourceConfiguratorManager.CreateTextPropertyEditor(lightAndSunblindPropertyInfo, parents(0))

                        Case Model.Configuration.Common.LightAndSunblindPropertyType.Numeric
                            ' Only numeric editors also receive the project's measurement system.
                            Common.ResourceConfiguratorManager.CreateNumericPropertyEditor(lightAndSunblindPropertyInfo, parents(0), Resource.ResourceManager.Project.MeasurementSystem)

                        Case Model.Configuration.Common.LightAndSunblindPropertyType.StateTextEnum
                            'Should never happen : Do nothing!
                    End Select
                End If
            End If
        Next

        ' The title prefix is the description of the output type member, so a description "Blind"
        ' gives titles such as "Blind - Rotation".
        Dim outputTitle = EnumTools.GetEnumMemberDescription(GetType(Model.Configuration.Common.LightAndSunblindOutputType), Resource.OutputType.Value)
        gbTranslation.Text = $"{outputTitle} - Translation"
        gbTranslationProps.Text = $"{outputTitle} - Translation"
        gbRotation.Text = $"{outputTitle} - Rotation"
        gbRotationProps.Text = $"{outputTitle} - Rotation"
        gbGeneral.Text = $"{outputTitle} - General"

        ' Each box's Y is the previous box's bottom plus both margins. For example, translation at
        ' Y 10 with height 200 and margins of 3 gives rotation Y 216. Rotation must be placed
        ' before general, because general's position depends on it.
        gbRotation.Location = New Point(gbRotation.Location.X, gbTranslation.Location.Y + gbTranslation.Height + gbTranslation.Margin.Bottom + gbRotation.Margin.Top)
        gbGeneral.Location = New Point(gbGeneral.Location.X, gbRotation.Location.Y + gbRotation.Height + gbRotation.Margin.Bottom + gbGeneral.Margin.Top)
        WinControls.LayoutLogic.ResumeLayout(Me)

    End Sub

End Class
End Namespace
