' Adds a Learn button, a signal-strength icon and a dBm label beside the module ID editor of a
' wireless module view model. CanCustomizePropertyEditor accepts only that ModuleId property.
' CustomizePropertyEditor builds the controls, loads cloned signal images and shows the disabled
' icon. The Learn button opens a learn dialog for the module's device; on OK it shows the reported
' RSSI as bars and writes the learned device ID back to the model resource. The equipment profile
' is also written back when it is positive and differs from the current type. Dispose releases the
' cloned images.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.Configuration
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win


Namespace UIPlatforms.Bacnet.Configuration.ViewModel

	''' <summary>
	''' Customizes the UI for displaying the wireless module resource.
	''' </summary>
	Public Class BacnetDynamicUIWirelessCustomizationHandler
        Inherits DynamicUICustomizationHandler
        ''' <summary>
        ''' These fields hold the controls and editor from the most recent CustomizePropertyEditor
        ''' call, so Learn and RefreshSignalBars act on the editor built last.
        ''' </summary>
        Private m_LearnButton As Button
        Private m_SignalBarsPictureBox As PictureBox
        Private m_SignalStrengthLabel As Label
        Private m_ModuleIDEditor As PropertyEditor
        ''' <summary>
        ''' Cloned images keyed by signal level, owned by this handler and disposed in Dispose.
        ''' </summary>
        Private m_Images As Dictionary(Of String, Image)

        ''' <summary>
        ''' Tells the <see cref="DynamicUICustomizationHandler"/> that it definetly customizes property editors.
        ''' </summary>
        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Creates a customization handler.
        ''' </summary>
        ''' <param name="dynamicUIControl">The <see cref="PropertyContainerDynamicUI"/> control
        ''' hosting the UI that will be customized.</param>
        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        ''' <summary>
        ''' Returns whether we know how to customize UI involving the provided property and its editor.
        ''' </summary>
        ''' <param name="prop">The property that is being displayed by the specified editor.</param>
        ''' <param name="editor">The <see cref="PropertyEditor"/> that is editing the specified property.</param>
        ''' <returns>Whether we know how to customize UI involving the provided property and its editor.</returns>
        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            Dim resource As BacnetWirelessModuleResourceViewModel

            ' Any other owner type or property is declined.
            resource = TryCast(prop.Owner, BacnetWirelessModuleResourceViewModel)

            If resource Is Nothing Then Return False

            If prop IsNot resource.ModuleId Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Customizes the UI involving the property and its editor.
        ''' </summary>
        ''' <param name="prop">The property that is being displayed by the specified editor.</param>
        ''' <param name="editor">The <see cref="PropertyEditor"/> that is editing the specified property.</param>
        ''' <remarks>Note that the property will always be editable within the editor.</remarks>
        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            Dim resource As BacnetWirelessModuleResourceViewModel

            ' The base notification can veto the customization; when it returns False, nothing is
            ' added.
            If Not MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then Return

            resource = TryCast(prop.Owner, BacnetWirelessModuleResourceViewModel)
            If resource Is Nothing Then Return

            m_LearnButton = New Button()
            m_LearnButton.Text = "Learn..."
            ' The button is 70 wide at base scale with the default button height, and the editor
            ' scales that size for the current display.
            m_LearnButton.Size = editor.ScalingHelper.ScaleSize(New Size(70, m_LearnButton.Size.Height))
            m_LearnButton.UseVisualStyleBackColor = True

            m_ModuleIDEditor = editor
            ' The lambda captures this resource, so each button learns for the module it was built
            ' with.
            AddHandler m_LearnButton.Click, Sub(clickSender, clickEvent) Learn(resource)

            ' Images must be loaded before RefreshSignalBars below, which reads m_Images and the
            ' picture box.
            InitilizeImages(CType(resource.ModelResource, BacnetWirelessModuleResource))

            m_SignalBarsPictureBox = New PictureBox()
            m_SignalBarsPictureBox.Size = New Size(18, 18)
            m_SignalBarsPictureBox.SizeMode = PictureBoxSizeMode.StretchImage
            m_SignalBarsPictureBox.Visible = True

            m_SignalStrengthLabel = New Label()
            m_SignalStrengthLabel.Text = ""
            m_SignalStrengthLabel.TextAlign = ContentAlignment.MiddleLeft
            m_SignalStrengthLabel.AutoSize = True
            m_SignalStrengthLabel.Visible = True

            ' -255 is the value this handler uses for no reading; it selects the disabled icon and
            ' an empty label.
            RefreshSignalBars(-255)

            editor.ExtraControls.Add(m_LearnButton)
            editor.ExtraControls.Add(m_SignalBarsPictureBox)
            editor.ExtraControls.Add(m_SignalStrengthLabel)
        End Sub

        Private Sub Learn(resource As BacnetWirelessModuleResourceViewModel)
            Dim modelResource As BacnetWirelessModuleResource

            ' Learning needs the device online and debugging inactive. If either check fails, a
            ' message is shown and the module is left unchanged.
            If Not resource.ModelResource.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show(My.Resources.UI_Strings.General_DeviceMustBePresent, ApplicationInformation.ApplicationName, MessageBoxButtons.OK,
                                MessageBoxIcon.Hand)
                Return
            End If

            If CType(Me.DynamicUIControl.TreeManager, BacnetResourceConfigurationTreeManager).Application.DebugActive Then
                MessageBox.Show(My.Resources.UI_Strings.WirelessModuleConfiguration_Learn_WhileDebugActive, ApplicationInformation.ApplicationName,
                    MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Return
            End If

            modelResource = CType(resource.ModelResource, BacnetWirelessModuleResource)

            ' The old reading is cleared before the dialog opens, so a cancelled learn shows the
            ' disabled icon rather than a stale strength.
            RefreshSignalBars(-255)

            Using learnForm = New EnOceanLearnForm(New BacnetWirelessDeviceLearnManager(modelResource.DevicePlatform.Device))
                learnForm.Application = CType(Me.DynamicUIControl.TreeManager, DisplayableResourceManager).Application
                learnForm.ShowDialog()

                ' On OK the RSSI is shown first, then the device ID is written to the model
                ' resource, not to the view model.
                If learnForm.DialogResult = DialogResult.OK Then
                    RefreshSignalBars(learnForm.RSSI)
                    modelResource.ModuleId.Value = learnForm.DeviceId

                    Try
                        ' A profile of zero or less is skipped, and the type is written only when
                        ' it differs. A NoMoreResourceAvailableException from that write becomes
                        ' an error on the module ID editor instead of propagating, and the
                        ' ModuleId already written stays.
                        If learnForm.EquipmentProfile > 0 Then
                            If modelResource.ModuleType.Value <> learnForm.EquipmentProfile Then
                                modelResource.ModuleType.Value = learnForm.EquipmentProfile
                            End If
                        End If
                    Catch exception As NoMoreResourceAvailableException
                        m_ModuleIDEditor.CustomError = exception.Message
                    End Try
                End If
            End Using
        End Sub

        Private Sub InitilizeImages(modelResource As BacnetWirelessModuleResource)
            m_Images = New Dictionary(Of String, Image)()
            ' Each image is a clone, so Dispose frees only copies owned here.
            m_Images.Add("SignalDisabled", DirectCast(My.Resources.SignalDisabled.Clone(), Image))
            m_Images.Add("Signal5Bars", DirectCast(My.Resources.Signal5bars.Clone(), Image))
            m_Images.Add("Signal4Bars", DirectCast(My.Resources.Signal4bars.Clone(), Image))
            m_Images.Add("Signal3Bars", DirectCast(My.Resources.Signal3bars.Clone(), Image))
            m_Images.Add("Signal2Bars", DirectCast(My.Resources.Signal2bars.Clone(), Image))
            m_Images.Add("Signal1Bar", DirectCast(My.Resources.Signal1bar.Clone(), Image))
            m_Images.Add("Signal0Bar", DirectCast(My.Resources.Signal0bar.Clone(), Image))
        End Sub

        Private Sub RefreshSignalBars(signalStrength As Integer)
            ' Cases are tested top-down and the first match wins. For example, -70 fails >= -50
            ' and >= -62 but meets >= -73, giving three bars; -100 falls through to no bars.
            Select Case signalStrength
                Case -255
                    m_SignalBarsPictureBox.Image = m_Images("SignalDisabled")
                Case Is >= -50
                    m_SignalBarsPictureBox.Image = m_Images("Signal5Bars")
                Case Is >= -62
                    m_SignalBarsPictureBox.Image = m_Images("Signal4Bars")
                Case Is >= -73
                    m_SignalBarsPictureBox.Image = m_Images("Signal3Bars")
                Case Is >= -85
                    m_SignalBarsPictureBox.Image = m_Images("Signal2Bars")
                Case Is >= -98
                    m_SignalBarsPictureBox.Image = m_Images("Signal1Bar")
                Case Else
                    m_SignalBarsPictureBox.Image = m_Images("Signal0Bar")
            End Select

            ' For -70 the label reads "-70 dBm"; for -255 it is empty.
            m_SignalStrengthLabel.Text = If((signalStrength = -255), String.Empty, CStr(signalStrength) & " dBm")
            m_SignalBarsPictureBox.Enabled = True
        End Sub

        ''' <summary>
        ''' Disposes managed resources, unregistering events, and possibly customizing
        ''' a resource.
        ''' </summary>
        ''' <remarks>Be sure to set the <see cref="DynamicUICustomizationHandler.DynamicUIControl"/>
        ''' reference to <see langword="Nothing"/> after unregistering events here.</remarks>
        Public Overrides Sub Dispose()
            ' The images exist only after CustomizePropertyEditor has run; until then Dispose does
            ' nothing.
            If m_Images Is Nothing Then Return

            For Each img As Image In m_Images.Values
                img.Dispose()
            Next
        End Sub
    End Class
End Namespace
