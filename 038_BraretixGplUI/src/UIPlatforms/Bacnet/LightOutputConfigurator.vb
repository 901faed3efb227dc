' A user control that builds its editing layout from the light output resource assigned to it.
' When the control loads, it goes through the resource's light output properties and, for each
' visible one, asks the shared configurator manager to create an editor of the matching kind
' inside the panel found on the light output tab. It then titles both group boxes with the output
' type's description and shows or hides the unit and COV increment editors by object type.
' Resource must be set before loading, because the layout code reads it without a null check.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Network.Win
Imports Braretix.Shared.Tools
Imports Braretix.Win.Controls

Namespace UIPlatforms.Bacnet
''' <summary>
''' UserControl that allows the configuration of a <see cref="BacnetLightOutputResource"/>.
''' </summary>
Public Class LightOutputConfigurator

    '****************************************************************************************
    '
    ' PUBLIC INTERFACE 
    '
    '****************************************************************************************

#Region "== PUBLIC PROPERTIES =="
    Private _Resource As BacnetLightOutputResource
    ''' <summary>
    ''' Gets or sets the current <see cref="BacnetLightOutputResource"/> instance managed by the configurator.
    ''' </summary>
    Public Property Resource() As BacnetLightOutputResource
        Set(ByVal value As BacnetLightOutputResource)
            ' Assigning a new resource after load does not rebuild the editors, since
            ' DisplayInterface runs only from the Load handler.
            Me._Resource = value
        End Set
        Get
            Return Me._Resource
        End Get
    End Property
#End Region

    '****************************************************************************************
    '
    ' PRIVATE IMPLEMENTATION
    '
    '****************************************************************************************

#Region "== CONTROL EVENTS =="

    ''' <summary>
    ''' Handles the load of the control.
    ''' </summary>
    Private Sub LightOutputConfigurator_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.DisplayInterface()
    End Sub


#End Region

#Region "== LAYOUT PROCESSING =="

    ''' <summary>
    ''' Displays the interface according to the properties of the resource.
    ''' </summary>
    Private Sub DisplayInterface()
        ' This call is paired with ResumeLayout at the end of the method, so all editors are added
        ' before layout resumes.
        LayoutLogic.SuspendLayout(Me)

        For Each propInfo As LightAndSunblindPropertyInfo In Me.Resource.LightOutputInfo.LightOutputProperties
            If propInfo.Visible = True Then
                ' The search includes nested controls, and the first match receives the editor. If
                ' nothing is found, the property gets no editor.
                Dim foundControls As Control() = Me.tabLightOutput.Controls.Find("oflpLightOutput", True)
                If foundControls.Length > 0 Then

                    ' StateTextEnum properties, and any type not listed here, get no editor.
                    Select Case propInfo.Type
                        Case LightAndSunblindPropertyType.StateTextEnum
                            'Do nothing for now
                        Case LightAndSunblindPropertyType.Numeric
                            ' Numeric editors also get the project's measurement system, reached
                            ' through the resource's manager.
                            ResourceConfiguratorManager.CreateNumericPropertyEditor(propInfo, foundControls(0), Me.Resource.ResourceManager.Project.MeasurementSystem)
                        Case LightAndSunblindPropertyType.[Enum]
                            ResourceConfiguratorManager.CreateEnumPropertyEditor(propInfo, foundControls(0))
                        Case LightAndSunblindPropertyType.[Boolean]
                            ResourceConfiguratorManager.CreateBooleanPropertyEditor(propInfo, foundControls(0))
                        Case LightAndSunblindPropertyType.Text
                            ResourceConfiguratorManager.CreateTextPropertyEditor(propInfo, foundControls(0))
                    End Select
                End If


            End If
        Next

        ' The stored output type value is cast to Enum, so it must map to a
        ' LightAndSunblindOutputType member for its description to be found.
        Dim strDisplayName As String = EnumTools.GetEnumMemberDescription(GetType(LightAndSunblindOutputType), CType(Me.Resource.OutputType.Value, [Enum]))

        
        Me.gbLight.Text = strDisplayName
        Me.gbLightProps.Text = strDisplayName
        ' Both branches set the visibility explicitly, so each load fully decides it.
        If (Me.Resource.GetObjectResource().ObjectType.Value = 1) Then

            Me.peObjectUnit.ProgrammerVisible = False
            Me.peCovIncrement.ProgrammerVisible = False
        Else
            Me.peObjectUnit.ProgrammerVisible = True
            Me.peCovIncrement.ProgrammerVisible = True
        End If


        LayoutLogic.ResumeLayout(Me)
    End Sub

#End Region


End Class
End Namespace
