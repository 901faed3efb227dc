' A dialog for editing the alarm settings of a wireless input resource. The embedded alarm
' configurator writes changes straight onto the resource through the bound panel. On Load the
' dialog takes a snapshot of alarm enable, alarm and fault value names, and every alarm parameter
' element, then builds the configurator. Closing with OK keeps the live edits, and any other close
' writes the snapshot back. WirelessInputResource and Application must be set before the form
' loads, because Load reads both.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win
Imports System.Windows.Forms

Namespace UIPlatforms.Bacnet
Public Class WirelessInputAlarmsConfiguration
    Private m_WirelessInputResource As BacnetWirelessInputResource
    Private m_Application As GplApplication

    ''' <summary>
    ''' These snapshot fields are filled by CopyLastSavedAlarmsConfiguration and read only by
    ''' RestoreLastSavedAlarmsConfiguration.
    ''' </summary>
    Private m_LastSavedAlarmsEnable As Boolean
    ''' <summary>
    ''' Its elements are matched to the resource's AlarmParameters elements by index, and each is
    ''' cast to the same kind of property, so the two structures must line up element for element.
    ''' </summary>
    Private m_LastSavedAlarmsParameters As New BacnetAlarmParametersProperty(Nothing, String.Empty)
    Private m_LastSavedAlarmValueNames As String
    Private m_LastSavedFaultValueNames As String

    Public Property WirelessInputResource() As BacnetWirelessInputResource
        Get
            Return m_WirelessInputResource
        End Get
        Set(ByVal value As BacnetWirelessInputResource)
            m_WirelessInputResource = value
        End Set
    End Property

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Private Sub WirelessInputAlarmsConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The snapshot is taken before InitializeView binds the configurator, so it holds the
        ' values as they were before any edit.
        CopyLastSavedAlarmsConfiguration()
        InitializeView()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' While the panel reports an error, OK does nothing and the dialog stays open.
        If Not opnlAlarms.IsInError Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Because edits were applied live, FormClosing writes the snapshot back as the dialog
        ' closes.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub WirelessInputAlarmsConfiguration_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any close that is not OK (Cancel, close box, Alt+F4, Escape) writes the snapshot back.
        If Me.DialogResult <> DialogResult.OK Then
            RestoreLastSavedAlarmsConfiguration()
        End If
    End Sub

    Private Sub InitializeView()
        Me.Text = String.Format("{0} Alarms Configuration", WirelessInputResource.CustomInputName.Value)

        Dim objectType As BacnetObjectType = WirelessInputResource.GetObjectType()

        Dim valueAlarmConfigurator As Control
        ' Binary and multi-state objects get their own configurators. Every other object type
        ' falls through to the analog configurator, which also needs a unit.
        Select Case objectType
            Case BacnetObjectType.Binary
                valueAlarmConfigurator = New BinaryValueAlarmConfigurator
            Case BacnetObjectType.MultiState
                valueAlarmConfigurator = New MultiStateValueAlarmConfigurator
            Case Else
                valueAlarmConfigurator = New AnalogValueAlarmConfigurator
                Dim unit As String
                ' A unit value of 95 shows a single space. Any other value is cast to
                ' EngineeringUnits and its short name is looked up, and the same unit goes to both
                ' the low and high limit editors.
                If (WirelessInputResource.ObjectUnit.Value = 95) Then
                    unit = " "
                Else
                    unit = Braretix.Network.Data.Units.UnitsManager.GetUnit(CType(CInt(WirelessInputResource.ObjectUnit.Value), Braretix.Network.Data.Units.EngineeringUnits)).ShortName
                End If
                CType(valueAlarmConfigurator, AnalogValueAlarmConfigurator).npeLowLimit.CustomUnits = unit
                CType(valueAlarmConfigurator, AnalogValueAlarmConfigurator).npeHighLimit.CustomUnits = unit
        End Select

        ' Every configurator created above must implement IValueAlarmConfigurator, or these casts
        ' throw.
        CType(valueAlarmConfigurator, IValueAlarmConfigurator).Resource = WirelessInputResource
        CType(valueAlarmConfigurator, IValueAlarmConfigurator).Application = Application

        valueAlarmConfigurator.Location = New System.Drawing.Point(6, 3)

        opnlAlarms.Controls.Add(valueAlarmConfigurator)
        opnlAlarms.ObjectToBind = WirelessInputResource
        Me.Controls.Add(opnlAlarms)
        ' The dialog height follows the configurator. For example, a configurator 200 pixels tall
        ' gives a 280-pixel dialog.
        Me.Height = valueAlarmConfigurator.Height + 80
    End Sub

    Private Sub CopyLastSavedAlarmsConfiguration()
        m_LastSavedAlarmsEnable = WirelessInputResource.AlarmEnable.Value
        m_LastSavedAlarmValueNames = WirelessInputResource.AlarmValueNames.Value
        m_LastSavedFaultValueNames = WirelessInputResource.FaultValueNames.Value

        ' Bit fields are copied bit by bit. Every other element is treated as an ObjectProperty
        ' and its Value is copied, so the snapshot's own objects receive the values rather than
        ' sharing the resource's elements.
        For iParam As Integer = 0 To DirectCast(WirelessInputResource.AlarmParameters, StructureProperty).Elements.Count - 1
            Dim element As ResourceProperty = DirectCast(WirelessInputResource.AlarmParameters, StructureProperty).Elements(iParam)
            If TypeOf element Is ExtendedBitFieldProperty Then
                Dim bitField As ExtendedBitFieldProperty = CType(element, ExtendedBitFieldProperty)
                For iBit As Integer = 0 To bitField.Bits.Count - 1
                    CType(CType(m_LastSavedAlarmsParameters, StructureProperty).Elements(iParam), ExtendedBitFieldProperty).Bits(iBit).Value = bitField.Bits(iBit).Value
                Next
            Else
                DirectCast(DirectCast(m_LastSavedAlarmsParameters, StructureProperty).Elements(iParam), ObjectProperty).Value = DirectCast(DirectCast(WirelessInputResource.AlarmParameters, StructureProperty).Elements(iParam), ObjectProperty).Value
            End If
        Next

    End Sub

    Private Sub RestoreLastSavedAlarmsConfiguration()
        WirelessInputResource.AlarmEnable.Value = m_LastSavedAlarmsEnable
        WirelessInputResource.AlarmValueNames.Value = m_LastSavedAlarmValueNames
        WirelessInputResource.FaultValueNames.Value = m_LastSavedFaultValueNames

        ' This mirrors the copy, looping over the snapshot's element count and writing each bit or
        ' Value back into the resource element at the same index.
        For iParam As Integer = 0 To DirectCast(m_LastSavedAlarmsParameters, StructureProperty).Elements.Count - 1
            Dim element As ResourceProperty = DirectCast(m_LastSavedAlarmsParameters, StructureProperty).Elements(iParam)
            If TypeOf element Is ExtendedBitFieldProperty Then
                Dim bitField As ExtendedBitFieldProperty = CType(element, ExtendedBitFieldProperty)
                For iBit As Integer = 0 To bitField.Bits.Count - 1
                    CType(DirectCast(WirelessInputResource.AlarmParameters, StructureProperty).Elements(iParam), ExtendedBitFieldProperty).Bits(iBit).Value = bitField.Bits(iBit).Value
                Next
            Else
                DirectCast(DirectCast(WirelessInputResource.AlarmParameters, StructureProperty).Elements(iParam), ObjectProperty).Value = DirectCast(DirectCast(m_LastSavedAlarmsParameters, StructureProperty).Elements(iParam), ObjectProperty).Value
            End If
        Next
    End Sub

End Class
End Namespace
