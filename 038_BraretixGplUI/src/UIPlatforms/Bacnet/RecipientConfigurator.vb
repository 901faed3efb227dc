' A user control that edits a BACnet recipient property. It binds the recipient to the
' ogbRecipient group box and switches tabs and fields to match the recipient type and MAC address
' length. Setting Recipient detaches the Type and MacAddressLength ValueChanged handlers from the
' previous recipient and attaches them to the new one; Disposed detaches them again. A 6-byte MAC
' address is edited as IPv4 text, which is parsed on Leave into the first four MAC elements.
' Application must be set before the device link is clicked.
Imports System.ComponentModel
Imports System.Net
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Network.Data.Services
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Bacnet
	Public Class RecipientConfigurator
		Inherits UserControl

		''' <summary>
		''' Must stay declared above m_RecipientName: field initializers run in declaration order,
		''' and m_RecipientName copies this value for the constructor's group box title.
		''' </summary>
		Private DefaultRecipientName As String = "Recipient"

		Public Sub New()
			InitializeComponent()
			ogbRecipient.Text = m_RecipientName
		End Sub

#Region "Properties"
		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property Application As GplApplication
			Get
				Return m_Application
			End Get
			Set(value As GplApplication)
				m_Application = value
			End Set
		End Property
		Private m_Application As GplApplication

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property Recipient() As BacnetRecipientProperty
			Get
				Return m_Recipient
			End Get
			Set
				' Detaching from the old recipient stops its value changes from redrawing this
				' control after it has been replaced.
				If (m_Recipient IsNot Nothing) Then
					RemoveHandler m_Recipient.Type.ValueChanged, AddressOf RecipientTypeValueChanged
					RemoveHandler m_Recipient.MacAddressLength.ValueChanged, AddressOf RecipientMacAddressLengthValueChanged
				End If

				m_Recipient = Value

				If (m_Recipient IsNot Nothing) Then

					ogbRecipient.ObjectToBind = m_Recipient
					AddHandler m_Recipient.Type.ValueChanged, AddressOf RecipientTypeValueChanged
					AddHandler m_Recipient.MacAddressLength.ValueChanged, AddressOf RecipientMacAddressLengthValueChanged

					UpdateRecipientType(m_Recipient.Type.Value)
					If (m_Recipient.MacAddressLength.Value = 6) Then
						tbIpAddress.Text = $"{m_Recipient.MacAddress.Elements(0).Value}.{m_Recipient.MacAddress.Elements(1).Value}.{m_Recipient.MacAddress.Elements(2).Value}.{m_Recipient.MacAddress.Elements(3).Value}"
					End If

					' Lengths other than 1 or 6 leave the address field visibility as it was.
					UpdateRecipientAddress(CInt(m_Recipient.MacAddressLength.Value))
				End If

			End Set
		End Property
		Private m_Recipient As BacnetRecipientProperty

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property RecipientName As String
			Get
				Return m_RecipientName
			End Get
			Set(value As String)
				m_RecipientName = value

				' Null or empty shows just the default title; "Boiler" would show "Recipient -
				' Boiler".
				If String.IsNullOrEmpty(m_RecipientName) Then
					ogbRecipient.Text = DefaultRecipientName
					Return
				End If

				ogbRecipient.Text = String.Format("{0} - {1}", DefaultRecipientName, m_RecipientName)
			End Set
		End Property
		Private m_RecipientName As String = DefaultRecipientName

		<Browsable(False)> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property EnableBroadcast() As Boolean
			Get
				Return m_EnableBroadcast
			End Get
			Set
				m_EnableBroadcast = Value

				' Rebuilding the list runs epeRecipientType_AddingEnumMember again, so the
				' broadcast types appear or vanish at once.
				epeRecipientType.RefreshValue()
			End Set
		End Property
		Private m_EnableBroadcast As Boolean = False
#End Region

#Region "Methods"
		''' <summary>
		''' The IP text is checked only when tbIpAddress is visible, which includes its parents, so
		''' a hidden address panel or tab always passes.
		''' </summary>
		Public Function PerformValidation() As Boolean
			Dim isValid As Boolean = True

			If tbIpAddress.Visible AndAlso GetIpAddress() Is Nothing Then
				isValid = False
			End If

			Return isValid
		End Function
#End Region

#Region "Event handlers"
		Private Sub llblSelectDevice_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblSelectDevice.LinkClicked
			' Looks up the first database device whose BACnet instance equals the recipient's
			' current instance, so the dialog can preselect it; the result may be Nothing.
			Dim deviceRef As IDevice = Application.DevicePlatform.Device.GetRoot().GetService(Of IDatabaseExplorationService)().FindFirstObject(Of IDevice)(Function(dev)
																																							   Dim bacnetService As IBacnetService = dev.GetService(Of IBacnetService)()
																																							   Return bacnetService IsNot Nothing AndAlso bacnetService.DeviceInstance = Recipient.DeviceObjectInstance.Value
																																						   End Function)

			Using dlgDevice = New DatabaseDeviceSelection()
				dlgDevice.Application = Application
				dlgDevice.SelectedDevice = deviceRef

				If dlgDevice.ShowDialog() = DialogResult.OK Then
					Dim deviceInstancetmp = dlgDevice.SelectedDevice.GetService(Of IBacnetService)().DeviceInstance
					' An instance of 0 or less is rejected: the recipient is set to 0 and an error
					' is shown on the instance editor instead of keeping the value.
					If deviceInstancetmp > 0 Then
						Recipient.DeviceObjectInstance.Value = deviceInstancetmp
						npeDeviceInstance.CustomError = String.Empty
					Else
						Recipient.DeviceObjectInstance.Value = 0
						npeDeviceInstance.CustomError = String.Format("Invalid device instance ({0})", deviceInstancetmp)
					End If
				End If
			End Using
		End Sub

		Private Sub tbIpAddress_Leave(sender As Object, e As EventArgs) Handles tbIpAddress.Leave
			' Clears any earlier error first, so a corrected entry no longer shows one.
			epeRecipientType.ErrorProvider.SetError(tbIpAddress, String.Empty)

			Dim address As IPAddress = GetIpAddress()

			If address IsNot Nothing Then

				' GetIpAddress returns only IPv4 addresses, so the byte array always has the four
				' bytes read here.
				Recipient.MacAddress.Elements(0).Value = address.GetAddressBytes()(0)
				Recipient.MacAddress.Elements(1).Value = address.GetAddressBytes()(1)
				Recipient.MacAddress.Elements(2).Value = address.GetAddressBytes()(2)
				Recipient.MacAddress.Elements(3).Value = address.GetAddressBytes()(3)

			Else
				epeRecipientType.ErrorProvider.SetError(tbIpAddress, "The IP adress format is invalid.")
			End If
		End Sub

		''' <summary>
		''' Returns Nothing when the text does not parse or parses to a non-IPv4 address; "::1"
		''' parses but is rejected.
		''' </summary>
		Private Function GetIpAddress() As IPAddress
			Dim address As IPAddress = Nothing
			IPAddress.TryParse(tbIpAddress.Text, address)
			If address IsNot Nothing AndAlso address.AddressFamily <> System.Net.Sockets.AddressFamily.InterNetwork Then
				address = Nothing
			End If

			Return address
		End Function
#End Region

		''' <summary>
		''' Runs the type layout once the control loads; with no recipient yet, type 0 is used.
		''' </summary>
		Private Sub RecipientConfigurator_Load(sender As Object, e As EventArgs) Handles MyBase.Load
			If Recipient IsNot Nothing Then
				UpdateRecipientType(Recipient.Type.Value)
			Else
				UpdateRecipientType(0)
			End If
		End Sub


		''' <summary>
		''' Removes the handlers so the recipient's properties do not keep calling into a disposed
		''' control.
		''' </summary>
		Private Sub RecipientConfigurator_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
			If m_Recipient IsNot Nothing Then
				RemoveHandler m_Recipient.Type.ValueChanged, AddressOf RecipientTypeValueChanged
				RemoveHandler m_Recipient.MacAddressLength.ValueChanged, AddressOf RecipientMacAddressLengthValueChanged
			End If
		End Sub

		Private Sub epeRecipientType_AddingEnumMember(sender As Object, e As AddingEnumMemberEventArgs) Handles epeRecipientType.AddingEnumMember
			' Enum members with a numeric value of 2 or more are dropped unless EnableBroadcast is
			' set; with the flag off only values 0 and 1 remain.
			If e.Item.NumericValue >= 2 AndAlso Not EnableBroadcast Then
				e.Cancel = True
			End If
		End Sub

		Private Sub RecipientTypeValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
			UpdateRecipientType(CInt(e.NewValue))
		End Sub

		''' <summary>
		''' Device and Address show their own tabs. Both broadcast types hide the tab control.
		''' RemoteBroadcast shows the address tab with the address type and fields hidden. Address
		''' turns those fields back on.
		''' </summary>
		Private Sub UpdateRecipientType(recipientType As Integer)
			Select Case recipientType
				Case BacnetRecipientType.Device
					uTabControlRecipient.SelectedTab = uTabPageDevice.Tab
					uTabControlRecipient.Visible = True
				Case BacnetRecipientType.Address
					uTabControlRecipient.SelectedTab = uTabPageAddress.Tab
					uTabControlRecipient.Visible = True

					epeAddressType.Visible = True
					flpRecipientAddress.Visible = True
				Case BacnetRecipientType.LocalBroadcast, BacnetRecipientType.GlobalBroadcast 'Broadcast recipient type
					uTabControlRecipient.Visible = False
				Case BacnetRecipientType.RemoteBroadcast
					uTabControlRecipient.SelectedTab = uTabPageAddress.Tab
					epeAddressType.Visible = False
					flpRecipientAddress.Visible = False
					uTabControlRecipient.Visible = True
			End Select

			' Copies the resulting control visibility into the bound properties' programmer
			' visibility, so hidden fields match hidden controls.
			ObjectBindingHelper.SetProgrammerVisibleUsingControlVisibility(uTabPageDevice)
			ObjectBindingHelper.SetProgrammerVisibleUsingControlVisibility(uTabPageAddress)
		End Sub

		Private Sub RecipientMacAddressLengthValueChanged(sender As Object, e As PropertyValueChangedEventArgs)
			UpdateRecipientAddress(CInt(e.NewValue))
		End Sub

		''' <summary>
		''' Length 1 shows the npeMstpAddress editor and length 6 shows the IP panel. Any other
		''' length changes nothing.
		''' </summary>
		Private Sub UpdateRecipientAddress(addressType As Integer)
			Select Case addressType
				Case 1
					npeMstpAddress.Visible = True
					pnlIpAddress.Visible = False
				Case 6
					npeMstpAddress.Visible = False
					pnlIpAddress.Visible = True
			End Select

			ObjectBindingHelper.SetProgrammerVisibleUsingControlVisibility(flpRecipientAddress)
		End Sub

	End Class
End Namespace
