' This control edits a light-and-sunblind module input resource. On Load it builds an enumeration
' editor helper for the resource's object resource. It then adds one editor for each visible
' module input property inside a layout found on the module input tab. The helper runs again each
' time the control becomes visible and is disposed with the control. Resource and Application must
' be set before Load because DisplayInterface reads both.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports CNFC = Braretix.Gpl.UI.UIPlatforms.Common.ResourceConfiguratorManager

Namespace UIPlatforms.Bacnet
Public Class LightAndSunblindModuleInputConfigurator

#Region " Fields "
    ''' <summary>
    ''' Stays Nothing until DisplayInterface runs on Load, so Disposed and VisibleChanged check it
    ''' first.
    ''' </summary>
    Private m_EnumHelper As BacnetEnumerationEditorHelper
#End Region

#Region " Properties "
    Public Property Resource() As BacnetLightAndSunblindModuleInputResource

    Public Property Application() As GplApplication
#End Region

#Region " Public Implementation "

    Private Sub LightAndSunblindModuleInputConfigurator_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        DisplayInterface()
    End Sub
#End Region

#Region " Private Implementation "

    Private Sub LightAndSunblindModuleInputConfigurator_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If Not m_EnumHelper Is Nothing Then
            m_EnumHelper.Dispose()
        End If
    End Sub

    Private Sub LightAndSunblindModuleInputConfigurator_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Re-running on each show refreshes the enumeration editors. The check skips the case
        ' where no helper has been built yet.
        If Visible AndAlso m_EnumHelper IsNot Nothing Then
            m_EnumHelper.Run()
        End If
    End Sub

    Private Sub DisplayInterface()
        With Me
            Braretix.Win.Controls.LayoutLogic.SuspendLayout(Me)

            ' The helper works on the object resource from GetObjectResource, not on Resource
            ' itself, and drives peEnumeration, peDefaultState and lnkConfigure.
            m_EnumHelper = New BacnetEnumerationEditorHelper(Application, Resource.GetObjectResource(), peEnumeration, peDefaultState, lnkConfigure)
            m_EnumHelper.Run()

            For Each moduleInputProperty In Resource.ModuleInputInfo.ModuleInputProperties
                If Not moduleInputProperty.Visible Then
                    Continue For
                End If

                ' The search includes nested controls. It is repeated for every property, and if
                ' no match exists, every property is skipped without an editor. Editors go into
                ' the first match.
                Dim ctrls = .tabModuleInput.Controls.Find("oflpModuleInput", True)
                If ctrls.Length = 0 Then
                    Continue For
                End If

                ' StateTextEnum, and any type not listed, gets no editor.
                Select Case moduleInputProperty.Type
                    Case LightAndSunblindPropertyType.Numeric
                        ' Numeric editors also receive the project's measurement system.
                        CNFC.CreateNumericPropertyEditor(moduleInputProperty,
                                                         ctrls(0),
                                                         Resource.ResourceManager.Project.MeasurementSystem)
                    Case LightAndSunblindPropertyType.Boolean
                        CNFC.CreateBooleanPropertyEditor(moduleInputProperty, ctrls(0))
                    Case LightAndSunblindPropertyType.Text
                        CNFC.CreateTextPropertyEditor(moduleInputProperty, ctrls(0))
                    Case LightAndSunblindPropertyType.[Enum]
                        CNFC.CreateEnumPropertyEditor(moduleInputProperty, ctrls(0))
                    Case LightAndSunblindPropertyType.StateTextEnum
                End Select
            Next

            ' This pairs with the SuspendLayout call above, so the layout is done once after all
            ' editors are added.
            Braretix.Win.Controls.LayoutLogic.ResumeLayout(Me)
        End With
    End Sub
#End Region
End Class
End Namespace
