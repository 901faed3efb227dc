' Edits one BACnet destination in a dialog. The caller sets Destination and Application before
' showing the form. Load calls Save on the destination, fills the controls and binds the property
' grid. OK validates the grid, copies the picker times back, turns the device instance back into a
' full identifier and calls Save. Cancel, and every close including one after OK, call Cancel on
' the destination.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet


Namespace UIPlatforms.Bacnet
Public Class DestinationConfiguration
    Private m_Application As GplApplication
    ''' <summary>
    ''' Must be assigned before the form loads, because Load and InitializeView use it without a
    ''' null check.
    ''' </summary>
    Private m_Destination As BacnetDestinationProperty

    Public Property Destination As BacnetDestinationProperty
        Get
            Return m_Destination
        End Get
        Set(ByVal Value As BacnetDestinationProperty)
            m_Destination = Value
        End Set
    End Property

    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal Value As GplApplication)
            m_Application = Value
        End Set
    End Property

#Region "Callbacks"
    ''' <summary>
    ''' Save runs before InitializeView rewrites DeviceObjectInstance, so the stored identifier is
    ''' saved first.
    ''' </summary>
    Private Sub DestinationConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        m_Destination.Save()
        Me.InitializeView()

        If Braretix.Shared.Runtime.CustomizablePropertyManager.Exists(Me.GetType, "Rename") Then
            ' The old image is kept so it can be disposed once the customized one replaces it. Any
            ' error from Dispose is ignored.
            Dim b As Bitmap = utmMain.Tools("Rename").SharedProps.AppearancesSmall.Appearance.Image
            utmMain.Tools("Rename").SharedProps.AppearancesSmall.Appearance.Image = Braretix.Shared.Runtime.CustomizablePropertyManager.GetPropertyValue(Me.GetType, "Rename")
            Try
                b.Dispose()
            Catch ex As Exception
            End Try

        End If

    End Sub

    Private Sub InitializeView()
        Me.Text = [String].Format("{0} Recipient Configuration", Me.m_Destination.ResourceOwner.Name)
        rcRecipient.Recipient = m_Destination.Recipient
        rcRecipient.Application = Me.m_Application

        ' Only the time of day is stored, so today's date fills in the rest of the value the
        ' picker needs. The stored parts are converted with CInt.
        startDateTimePicker.DateTime = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, CInt(m_Destination.FromTime.Hour.Value), CInt(m_Destination.FromTime.Minute.Value), CInt(m_Destination.FromTime.Second.Value))
        endDateTimePicker.DateTime = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, CInt(m_Destination.ToTime.Hour.Value), CInt(m_Destination.ToTime.Minute.Value), CInt(m_Destination.ToTime.Second.Value))

        'Entered value is spec value not device object instance number
        If m_Destination.Recipient.Type.Value = BacnetRecipientType.Device Then

            ' The stored value is read as a whole object identifier, and only its instance part is
            ' put back for the user to edit.
            Dim BacnetId As New ObjectIdentifier(CUInt(m_Destination.Recipient.DeviceObjectInstance.Value))
            m_Destination.Recipient.DeviceObjectInstance.Value = BacnetId.InstanceId
        End If

        'Bind form
        ogbConfiguration.ObjectToBind = m_Destination
    End Sub

    ''' <summary>
    ''' This also runs after OK's Save, so Cancel follows Save on that path.
    ''' </summary>
    Private Sub DestinationConfiguration_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        m_Destination.Cancel()
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OK_Button.Click
        ' If the grid reports an error, the dialog stays open and nothing is written back.
        If ogbConfiguration.IsInError() Then Exit Sub

        m_Destination.FromTime.Hour.Value = startDateTimePicker.DateTime.Hour
        m_Destination.FromTime.Minute.Value = startDateTimePicker.DateTime.Minute
        m_Destination.FromTime.Second.Value = startDateTimePicker.DateTime.Second

        m_Destination.ToTime.Hour.Value = endDateTimePicker.DateTime.Hour
        m_Destination.ToTime.Minute.Value = endDateTimePicker.DateTime.Minute
        m_Destination.ToTime.Second.Value = endDateTimePicker.DateTime.Second

        'Get object instance number from the entered spec value. Not saved in control
        If m_Destination.Recipient.Type.Value = BacnetRecipientType.Device Then

            ' This reverses the load step: Device type plus the entered instance, stored as a
            ' 32-bit identifier.
            Dim BacnetId As New ObjectIdentifier(ObjectType.Device, CInt(m_Destination.Recipient.DeviceObjectInstance.Value))
            m_Destination.Recipient.DeviceObjectInstance.Value = BacnetId.ToUInt32
        End If

        m_Destination.Save()

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        ' FormClosed calls Cancel again after Close.
        m_Destination.Cancel()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region


End Class
End Namespace
