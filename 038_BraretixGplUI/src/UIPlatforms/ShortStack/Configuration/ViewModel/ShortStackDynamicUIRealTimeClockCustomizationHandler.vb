' Adds two buttons to the editor of a device resource's DateTime property. Read Device Time asks
' the device's LON service for its clock and writes the result into the property as text.
' Synchronize sets the device clock to the local machine's current time and then reads it back, so
' the property shows what the device reports rather than the value that was sent. Each button's
' click handler captures the resource of the editor it was built for.
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.ShortStack.Configuration.ViewModel
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack.Configuration.ViewModel
    Public Class ShortStackDynamicUIRealTimeClockCustomizationHandler
        Inherits DynamicUICustomizationHandler

        ''' <summary>
        ''' Overwritten each time CustomizePropertyEditor runs. Its click handler does not depend on
        ''' this field.
        ''' </summary>
        Private m_ReadButton As Button
        ''' <summary>
        ''' Synchronize re-reads the clock of the resource it was created for; both fields are set
        ''' together in CustomizePropertyEditor.
        ''' </summary>
        Private m_SyncButton As Button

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
            ' Only the DateTime property of a device resource view model qualifies. This is
            ' checked by object identity, not by name.
            If TypeOf (prop.Owner) IsNot ShortStackDeviceResourceViewModel Then
                Return False
            Else
                Dim resource = CType(prop.Owner, ShortStackDeviceResourceViewModel)

                If Not prop Is resource.DateTime Then
                    Return False
                End If
            End If

            Return True
        End Function

        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty,
                                                     ByVal editor As PropertyEditor)
            ' The base class can cancel the customization. The editor is then left without the
            ' extra buttons.
            If Not NotifyPropertyEditorCustomizing(prop, editor) Then Return

            Dim resource = TryCast(prop.Owner, ShortStackDeviceResourceViewModel)

            If resource Is Nothing Then
                Return
            End If

            m_ReadButton = New Button
            m_ReadButton.Text = "Read Device Time"
            ' A design width of 120 is scaled for the display. The default button height is kept.
            m_ReadButton.Size = editor.ScalingHelper.ScaleSize(New Size(120, m_ReadButton.Size.Height))
            m_ReadButton.UseVisualStyleBackColor = True
            ' The lambda captures the resource, so clicking acts on this editor's resource even
            ' after the field points to a newer button.
            AddHandler m_ReadButton.Click, Sub(clickSender As Object, clickEvent As EventArgs) ReadDeviceTime(resource)

            m_SyncButton = New Button
            m_SyncButton.Text = "Synchronize"
            m_SyncButton.Size = editor.ScalingHelper.ScaleSize(New Size(90, m_SyncButton.Size.Height))
            m_SyncButton.UseVisualStyleBackColor = True
            AddHandler m_SyncButton.Click, Sub(clickSender As Object, clickEvent As EventArgs) Synchronize(resource)

            editor.ExtraControls.Add(m_ReadButton)
            editor.ExtraControls.Add(m_SyncButton)
        End Sub

        Private Sub ReadDeviceTime(ByVal resource As ShortStackDeviceResourceViewModel)
            ' Reaches the device through INetworkObject to get its ILonService, then asks it for
            ' the device's current date and time.
            Dim deviceTime = CType(resource.ModelResource.DevicePlatform.Device, Network.Data.INetworkObject).GetService(Of ILonService).GetDateTime
            ' Stored as text: the long date, a space, then the long time, both in the current
            ' culture's format.
            resource.DateTime.Value = deviceTime.ToLongDateString & " " & deviceTime.ToLongTimeString
        End Sub

        Private Sub Synchronize(ByVal resource As ShortStackDeviceResourceViewModel)
            CType(resource.ModelResource.DevicePlatform.Device, Network.Data.INetworkObject).GetService(Of ILonService).SetDateTime(System.DateTime.Now)
            ' Reads the clock back so the displayed value comes from the device.
            ReadDeviceTime(resource)
        End Sub
    End Class
End Namespace
