' Customizes the dynamic property UI for EnOceanDeviceResource objects: DeviceType gets its own
' editor, and each DeviceId editor gets a Learn button, a signal picture and a dBm label. Each
' resource whose DeviceId editor is customized is kept in a set, and its DeviceId ValueChanged
' event is hooked. That event and the control's EvaluateChildErrors event both rerun a check that
' puts an error on every registered DeviceId editor whose identifier is already in use and clears
' it otherwise. Learn checks the device state, runs a modal EnOceanLearnForm and writes the
' identifier, profile and RSSI it returns back. Dispose unhooks everything and disposes the signal
' images.
Imports Braretix.Controls.Editors
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports System.ComponentModel
Imports Braretix.Gpl.UI.UIPlatforms.IP
Imports Braretix.Gpl.UI

Namespace UI.UIPlatforms.IP.EnOcean
    Public Class EnOceanDeviceDynamicUICustomizationHandler
        Inherits DynamicUICustomizationHandler

        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.new(dynamicUIControl)

            ' Detect conflict between unique DeviceId for EnOceanDevices based on validation environment
            AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors

        End Sub

        Public Overrides Sub Dispose()
            ' The IsDisposed guard stops a second Dispose from unhooking or disposing images
            ' again; the base Dispose runs either way.
            If (Not MyBase.IsDisposed) Then
                RemoveHandler DynamicUIControl.EvaluateChildErrors, AddressOf OnEvaluateChildErrors
                ' ToList copies the set because UnregisterResourceHandlers removes from it while
                ' this loop runs.
                For Each resource In m_RegisteredResources.ToList()
                    UnregisterResourceHandlers(resource)
                Next
                'dispose of images
                If Not m_Images Is Nothing Then
                    For Each img In m_Images.Values
                        img.Dispose()
                    Next
                End If


            End If
            MyBase.Dispose()
        End Sub

        Private Sub OnEvaluateChildErrors(ByVal sender As Object, ByVal e As EventArgs)
            EvaluateEnOceanDeviceIdentifiersAreUnique()
        End Sub

#Region "Init/Dsipose"
#End Region

#Region "Detect duplicate DeviceID"

        Private Sub EvaluateEnOceanDeviceIdentifiersAreUnique()
            ' Every registered resource is rechecked, not only the one that changed, so an editor
            ' whose conflict has gone away gets its error cleared.
            For Each resource In m_RegisteredResources
                ' The empty string is what clears an earlier error on the editor.
                Dim newError As String = String.Empty
                If resource.IsDeviceIdentifierAlreadyInUse() Then
                    ' Published the Information message with corresponding PoI
                    newError = "More than one EnOcean devices are using the same identifier."
                End If

                ' A resource whose DeviceId editor is not found in the control is skipped.
                Dim editor = ObjectBindingHelper.FindPropertyEditorControl(DynamicUIControl, resource.DeviceId)
                If editor IsNot Nothing Then
                    editor.CustomError = newError
                End If
            Next
        End Sub

        ''' <summary>
        ''' Holds the resources whose DeviceId editors were customized; the Contains checks below
        ''' keep each one added and subscribed at most once.
        ''' </summary>
        Private m_RegisteredResources As New HashSet(Of EnOceanDeviceResource)()

        Private Sub RegisterResourceHandlers(ByVal resource As EnOceanDeviceResource)
            If (Not m_RegisteredResources.Contains(resource)) Then
                m_RegisteredResources.Add(resource)

                AddHandler resource.DeviceId.ValueChanged, AddressOf OnDeviceIdChanged
            End If
        End Sub

        Private Sub UnregisterResourceHandlers(ByVal resource As EnOceanDeviceResource)
            If (m_RegisteredResources.Contains(resource)) Then
                m_RegisteredResources.Remove(resource)

                RemoveHandler resource.DeviceId.ValueChanged, AddressOf OnDeviceIdChanged
            End If
        End Sub

        Private Sub OnDeviceIdChanged(ByVal sender As Object, ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            Dim changedResource = TryCast(e.RootEvent.Property.Owner, EnOceanDeviceResource)
            ' The recheck runs only for a change of the DeviceId property of an
            ' EnOceanDeviceResource with ValueChanged set; other events reaching this handler are
            ' ignored.
            If (changedResource IsNot Nothing AndAlso e.RootEvent.Property Is changedResource.DeviceId AndAlso e.RootEvent.ValueChanged) Then
                EvaluateEnOceanDeviceIdentifiersAreUnique()
            End If
        End Sub

#End Region

        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function CanCreatePropertyEditor(ByVal prop As Braretix.Shared.Properties.ObjectProperty, ByVal e As EditorCreatingEventArgs) As Boolean

            Dim resource = TryCast(prop.Owner, EnOceanDeviceResource)

            ' CreatePropertyEditor checks only the owner type, so this test is what limits the
            ' replacement editor to DeviceType.
            If resource IsNot Nothing AndAlso prop Is resource.DeviceType Then
                Return True
            End If

            Return False


        End Function

        Public Overrides Sub CreatePropertyEditor(ByVal prop As Braretix.Shared.Properties.ObjectProperty, ByVal e As EditorCreatingEventArgs)

            Dim resource = TryCast(prop.Owner, EnOceanDeviceResource)

            If resource IsNot Nothing Then
                ' The editor receives the resource's device platform, a label made of the
                ' DeviceType display name plus a colon, and DeviceType as its bound property.
                e.Editor = New EnOceanDevicePropertyEditor() With {.Platform = resource.DevicePlatform}
                e.Editor.PropertyName = resource.DeviceType.DisplayName & ":"
                e.Editor.BoundProperty = resource.DeviceType
            End If

        End Sub


        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As Braretix.Shared.Properties.ObjectProperty, ByVal editor As PropertyEditor) As Boolean

            Dim resource = TryCast(prop.Owner, EnOceanDeviceResource)

            If resource Is Nothing Then
                Return False
            End If

            ' Only DeviceId editors get the Learn button and signal controls added in
            ' CustomizePropertyEditor.
            If prop Is resource.DeviceId Then
                ' ... particular editor related to an exiting property. Editors can be found using the helper method ObjectBindingHelper.FindPropertyEditorControl
                Return True
            End If

            ' By default, skip customization
            Return False

        End Function

        ' Custom extra Ui controls
#Region "Advanced configuration related items"
        Private m_LearnButton As Button

        Private m_SignalBarsPictureBox As PictureBox
        Private m_SignalStrengthLabel As Label


        ' In the case of the common EnOcean source mode, the device Id editor is the main displayed editor
        Private m_DeviceIDEditor As PropertyEditor
        ''' <summary>
        ''' Signal images keyed by name; they are loaded on the first customization, read by
        ''' RefreshSignalBars and disposed in Dispose.
        ''' </summary>
        Private m_Images As Dictionary(Of String, Drawing.Image)

        ''' <summary>
        ''' These fields are overwritten on each call, so they hold the controls of the most
        ''' recently customized DeviceId editor. A learn button click points the editor and signal
        ''' fields back to its own editor and controls.
        ''' </summary>
        Public Overrides Sub CustomizePropertyEditor(ByVal prop As Braretix.Shared.Properties.ObjectProperty, ByVal editor As PropertyEditor)

            ' When the base notification returns False, nothing is registered or created.
            If (Not MyBase.NotifyPropertyEditorCustomizing(prop, editor)) Then
                Return
            End If

            Dim resource = TryCast(prop.Owner, EnOceanDeviceResource)

            If resource Is Nothing Then
                Return
            End If

            ' Registering the resource joins it to the duplicate-identifier check; customizing the
            ' same resource again does not subscribe twice.
            RegisterResourceHandlers(resource)

            m_LearnButton = New Button()
            m_LearnButton.Text = "Learn..."
            ' The width of 70 is scaled by the editor's helper, while the height stays the
            ' button's default.
            m_LearnButton.Size = editor.ScalingHelper.ScaleSize(New Drawing.Size(70, m_LearnButton.Size.Height))
            m_LearnButton.UseVisualStyleBackColor = True
            m_DeviceIDEditor = editor

            ' One image set is shared by all editors of this handler.
            If m_Images Is Nothing Then
                InitilizeImages(resource)
            End If
            m_SignalBarsPictureBox = New PictureBox With {.Size = New Drawing.Size(18, 18), .SizeMode = PictureBoxSizeMode.StretchImage, .Visible = True}
            m_SignalStrengthLabel = New Label With {.Text = "", .TextAlign = Drawing.ContentAlignment.MiddleLeft, .AutoSize = True, .Visible = True}
            ' -255 is the no-reading value: it shows the disabled image and an empty label until a
            ' learn completes.
            RefreshSignalBars(-255)
            ' The lambda captures this resource, its editor and its signal controls, so each button
            ' learns for the resource of its own editor and shows the signal on that editor.
            Dim signalBars = m_SignalBarsPictureBox
            Dim signalLabel = m_SignalStrengthLabel
            AddHandler m_LearnButton.Click, Sub(clickSender, clickEvent)
                                                m_DeviceIDEditor = editor
                                                m_SignalBarsPictureBox = signalBars
                                                m_SignalStrengthLabel = signalLabel
                                                Learn(resource)
                                            End Sub

            editor.ExtraControls.Add(m_LearnButton)
            editor.ExtraControls.Add(m_SignalBarsPictureBox)
            editor.ExtraControls.Add(m_SignalStrengthLabel)

        End Sub


        Private Sub Learn(ByVal resource As EnOceanDeviceResource)


            ' The cast requires the tree manager to be an IPResourceConfigurationManager; its
            ' Application supplies the debug state, and the form below gets the same object.
            Dim application = CType(DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application

            ' Learning needs the device online and no active debug session; otherwise an error box
            ' is shown and the resource is left unchanged.
            If (Not resource.DevicePlatform.DeviceIsOnline) Then
                MessageBox.Show(My.Resources.UI_Strings.General_DeviceMustBePresent, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            If (application.DebugActive) Then
                MessageBox.Show(My.Resources.UI_Strings.WirelessModuleConfiguration_Learn_WhileDebugActive,
                  Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' reset signals
            ' Ensure new 'learn' procedure starts in a clean way

            RefreshSignalBars(-255)

            ' Prepare potential User defined Equipment profile

            Dim learnParameters As New EnOceanDeviceStartLearnRequestParameters()

            ' Only a DeviceType that differs from its default is passed on as a requested profile;
            ' otherwise the parameter keeps its own value.
            If (resource.DeviceType.Value <> resource.DeviceType.DefaultValue) Then
                learnParameters.DeviceType.Value = resource.DeviceType.Value
            End If

            ' The application's main form is passed as the ISynchronizeInvoke that the learn
            ' manager receives.
            Dim learnManager As EnOceanDeviceLearnManager = GetLearnManager(resource.DevicePlatform.Device, application.MainForm, learnParameters)

            Using form As New EnOceanLearnForm(learnManager)
                form.Application = CType(DynamicUIControl.TreeManager, IPResourceConfigurationManager).Application
                form.SensorDisplayName = "EnOcean"

                ' Start Learn Process
                form.ShowDialog()

                ' Check Form Status
                ' We got a value
                If (form.DialogResult = System.Windows.Forms.DialogResult.OK) Then
                    ' An OK result can still carry an error from the learn manager; then nothing
                    ' is written back and the signal display stays reset.
                    If (Not String.IsNullOrEmpty(learnManager.ErrorMessage)) Then
                        MessageBox.Show(learnManager.ErrorMessage, Braretix.Shared.Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If

                    ' Assigning DeviceId on the next line raises ValueChanged, which
                    ' OnDeviceIdChanged handles by rerunning the uniqueness check when it reports
                    ' a change.
                    RefreshSignalBars(form.RSSI)

                    ' Update device identifier
                    resource.DeviceId.Value = form.DeviceId

                    Try
                        ' A profile of zero or less leaves DeviceType unchanged, and an equal
                        ' value is not assigned again.
                        If (form.EquipmentProfile > 0) Then
                            If (resource.DeviceType.Value <> form.EquipmentProfile) Then
                                resource.DeviceType.Value = form.EquipmentProfile
                            End If
                        End If

                    Catch ex As NoMoreResourceAvailableException
                        ' Assigning DeviceType can run out of resources. DeviceId has already been
                        ' updated at that point, and the message goes to the DeviceId editor of the
                        ' learned device.
                        m_DeviceIDEditor.CustomError = ex.Message
                    End Try

                End If
            End Using

        End Sub

        ''' <summary>
        ''' The learn manager for the resource's device; a platform's own handler supplies its own.
        ''' </summary>
        Protected Overridable Function GetLearnManager(ByVal device As Braretix.Network.Data.IDevice, ByVal synchronizationObject As ISynchronizeInvoke, ByVal learnParameters As EnOceanDeviceStartLearnRequestParameters) As EnOceanDeviceLearnManager
            Return New EnOceanDeviceLearnManager(device, synchronizationObject, learnParameters)
        End Function

        ''' <summary>
        ''' These keys must match the names RefreshSignalBars looks up; a missing key would throw
        ''' KeyNotFoundException there.
        ''' </summary>
        Private Sub InitilizeImages(ByVal modelResource As EnOceanDeviceResource)
            m_Images = New Dictionary(Of String, Drawing.Image)()
            m_Images.Add("SignalDisabled", My.Resources.SignalDisabled)
            m_Images.Add("Signal5Bars", My.Resources.Signal5bars.Clone())
            m_Images.Add("Signal4Bars", My.Resources.Signal4bars.Clone())
            m_Images.Add("Signal3Bars", My.Resources.Signal3bars.Clone())
            m_Images.Add("Signal2Bars", My.Resources.Signal2bars.Clone())
            m_Images.Add("Signal1Bar", My.Resources.Signal1bar.Clone())
            m_Images.Add("Signal0Bar", My.Resources.Signal0bar.Clone())
        End Sub

        Private Sub RefreshSignalBars(ByVal signalStrength As Integer)
            ' Cases are tried from the top, so -255 is caught before Case Else, and each bound
            ' covers the range down to the next one. For example, -70 fails >= -62 but passes >=
            ' -73, so it shows three bars and the label "-70 dBm"; -99 falls through to zero bars.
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
            m_SignalStrengthLabel.Text = If(signalStrength = -255, String.Empty, signalStrength & " dBm")
            m_SignalBarsPictureBox.Enabled = True
        End Sub


#End Region

    End Class
End Namespace
