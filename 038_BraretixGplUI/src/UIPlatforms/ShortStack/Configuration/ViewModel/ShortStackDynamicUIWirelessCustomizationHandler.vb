' Adds a Learn button, a signal-bars picture and a dBm label next to the ModuleId editor of a
' wireless module resource. Learn checks that the device is online and that debugging is not
' active, then opens a learn dialog. If the user confirms the dialog, the handler shows the
' received signal strength, stores the learned module ID and may change the module type.
' RefreshSignalBars converts a dBm value into one of six bar images, with -255 meaning no reading.
' The images are cloned into a per-handler dictionary, and Dispose releases them.
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports System.Windows.Forms
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
    ''' <summary>
    ''' Adds a Learn button to the Module ID editor.
    ''' Adds the RSSI (signal strength) indicator bar icons.
    ''' </summary>
    Public Class ShortStackDynamicUIWirelessCustomizationHandler
        Inherits DynamicUICustomizationHandler

        Private m_LearnButton As Button
        Private m_SignalBarsPictureBox As PictureBox
        Private m_SignalStrengthLabel As Label
        ''' <summary>
        ''' Kept so that Learn can show a module-type error on the ModuleId editor.
        ''' </summary>
        Private m_ModuleIDEditor As PropertyEditor
        ''' <summary>
        ''' Keys must match the names used in RefreshSignalBars, or the lookups there throw
        ''' KeyNotFoundException.
        ''' </summary>
        Private m_Images As Dictionary(Of String, Image)

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty,
                                                             ByVal editor As PropertyEditor) As Boolean
            If TypeOf (prop.Owner) IsNot ShortStackWirelessModuleResourceViewModel Then
                Return False
            Else
                Dim resource = CType(prop.Owner, ShortStackWirelessModuleResourceViewModel)

                If Not prop Is resource.ModuleId Then
                    Return False
                End If
            End If

            Return True
        End Function

        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty,
                                                     ByVal editor As PropertyEditor)
            ' The base class can cancel the customization. The editor then gets none of the extra
            ' controls.
            If Not NotifyPropertyEditorCustomizing(prop, editor) Then Return

            Dim resource = TryCast(prop.Owner, ShortStackWirelessModuleResourceViewModel)

            If resource Is Nothing Then
                Return
            End If

            m_LearnButton = New Button
            m_LearnButton.Text = "Learn..."
            m_LearnButton.Size = editor.ScalingHelper.ScaleSize(New Size(70, m_LearnButton.Size.Height))
            m_LearnButton.UseVisualStyleBackColor = True
            Me.m_ModuleIDEditor = editor
            ' The lambda captures this editor's resource, so Learn acts on it even after the
            ' fields are reassigned.
            AddHandler m_LearnButton.Click, Sub(clickSender As Object, clickEvent As EventArgs) Learn(resource)

            ' The images must be loaded before the RefreshSignalBars(-255) call below, which reads
            ' from m_Images.
            InitilizeImages(resource.ModelResource)
            m_SignalBarsPictureBox = New PictureBox

            m_SignalBarsPictureBox.Size = New Size(18, 18)
            m_SignalBarsPictureBox.SizeMode = PictureBoxSizeMode.StretchImage
            m_SignalBarsPictureBox.Visible = True

            m_SignalStrengthLabel = New Label()
            m_SignalStrengthLabel.Text = ""
            m_SignalStrengthLabel.TextAlign = ContentAlignment.MiddleLeft
            m_SignalStrengthLabel.AutoSize = True
            m_SignalStrengthLabel.Visible = True

            ' Starts in the no-reading state: the disabled icon and an empty label.
            RefreshSignalBars(-255)

            editor.ExtraControls.Add(m_LearnButton)
            editor.ExtraControls.Add(m_SignalBarsPictureBox)
            editor.ExtraControls.Add(m_SignalStrengthLabel)
        End Sub

        Private Sub Learn(ByVal resource As ShortStackWirelessModuleResourceViewModel)
            ' The online check comes first. Each failed check shows an error box and returns
            ' without changing anything.
            If Not resource.ModelResource.DevicePlatform.DeviceIsOnline Then
                MessageBox.Show(My.Resources.UI_Strings.General_DeviceMustBePresent, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            ElseIf CType(Me.DynamicUIControl.TreeManager, ShortStackResourceConfigurationTreeManager).Application.DebugActive Then
                MessageBox.Show(My.Resources.UI_Strings.WirelessModuleConfiguration_Learn_WhileDebugActive, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Writes from here on go straight to the model resource, not through the view model.
            Dim modelResource = CType(resource.ModelResource, Braretix.Gpl.Model.Configuration.ShortStack.ShortStackWirelessModuleResource)
            ' Resets the indicator, so a cancelled dialog leaves it in the no-reading state.
            RefreshSignalBars(-255)

            ' Using disposes the form once the dialog closes. The learn manager works against the
            ' module's device platform.
            Using learnForm = New EnOceanLearnForm(New Braretix.Gpl.Model.Configuration.ShortStack.ShortStackWirelessModuleLearnManager(resource.ModelResource.DevicePlatform))
                learnForm.Application = CType(DynamicUIControl.TreeManager, DisplayableResourceManager).Application
                learnForm.ShowDialog()

                ' Results are applied only when the user confirms the dialog.
                If learnForm.DialogResult = DialogResult.OK Then
                    RefreshSignalBars(learnForm.RSSI)

                    ' The ID is written before the type, so it stays set even if the type change
                    ' below throws.
                    modelResource.ModuleId.Value = learnForm.DeviceId

                    Try
                        ' The module type changes only when the profile is above zero and differs
                        ' from the current type.
                        If learnForm.EquipmentProfile > 0 AndAlso modelResource.ModuleType.Value <> learnForm.EquipmentProfile Then
                            modelResource.ModuleType.Value = learnForm.EquipmentProfile
                        End If
                    Catch ex As Gpl.Model.Configuration.NoMoreResourceAvailableException
                        ' A lack of resources for the new type is shown as an error on the
                        ' ModuleId editor instead of being raised further.
                        m_ModuleIDEditor.CustomError = ex.Message
                    End Try
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Each image is a clone owned by this handler and disposed in Dispose.
        ''' </summary>
        Private Sub InitilizeImages(ByVal modelResource As Braretix.Gpl.Model.Configuration.ShortStack.ShortStackWirelessModuleResource)
            m_Images = New Dictionary(Of String, Image)
            m_Images.Add("SignalDisabled", My.Resources.Resources.SignalDisabled.Clone())
            m_Images.Add("Signal5Bars", My.Resources.Resources.Signal5bars.Clone())
            m_Images.Add("Signal4Bars", My.Resources.Resources.Signal4bars.Clone())
            m_Images.Add("Signal3Bars", My.Resources.Resources.Signal3bars.Clone())
            m_Images.Add("Signal2Bars", My.Resources.Resources.Signal2bars.Clone())
            m_Images.Add("Signal1Bar", My.Resources.Resources.Signal1bar.Clone())
            m_Images.Add("Signal0Bar", My.Resources.Resources.Signal0bar.Clone())
        End Sub

        Private Sub RefreshSignalBars(ByVal signalStrength As Integer)
            ' -255 is tested first because it would otherwise fall into Case Else. Example: -70
            ' fails the -50 and -62 tests and passes >= -73, which gives 3 bars; -99 falls through
            ' to 0 bars.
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

            ' For -70 the label reads "-70 dBm". It is empty in the no-reading state.
            m_SignalStrengthLabel.Text = If(signalStrength = -255, String.Empty, signalStrength & " dBm")
            m_SignalBarsPictureBox.Enabled = True
        End Sub

        ''' <summary>
        ''' Disposes every cloned image. If no editor was ever customized, m_Images is Nothing and
        ''' nothing is disposed.
        ''' </summary>
        Public Overrides Sub Dispose()
            If m_Images IsNot Nothing Then
                For Each k As KeyValuePair(Of String, Image) In m_Images
                    k.Value.Dispose()
                Next
            End If
        End Sub
    End Class
End Namespace
