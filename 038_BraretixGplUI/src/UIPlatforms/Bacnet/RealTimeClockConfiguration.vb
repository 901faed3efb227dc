' Edits a BACnet real-time clock resource: the daylight saving flag and the time zone, plus
' reading and synchronizing the device clock. Time zones are shown in a custom enum editor bound
' to a private index property, and that index points into the list returned by
' TimeZoneInfo.GetTimeZones. LoadTimeZoneInfos and WriteUtcOffsetFromTimezone both rely on that
' list keeping the same order. Choosing a zone copies its bias and standard name into the
' resource, and both sending and synchronizing rewrite those values first. The Loading flag keeps
' index changes made by the load event from being written back.
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data.Bacnet.Services

Namespace UIPlatforms.Bacnet
Public Class RealTimeClockConfiguration
    Inherits BacnetResourceConfiguration


    ''' <summary>
    ''' Holds the selected zone's position in the GetTimeZones list, not a device value; the editor
    ''' binds to it, and its ValueChanged event drives the resource update.
    ''' </summary>
    Private WithEvents m_TempIndexProperty As New Model.Configuration.ScalarProperty(Nothing, "Index", Model.Configuration.ScalarPropertyType.SignedInteger32Bits)

#Region "Properties"
    Public Overloads Property Resource() As BacnetRealTimeClockResource
        Get
            Return MyBase.Resource
        End Get
        Set(ByVal value As BacnetRealTimeClockResource)
            MyBase.Resource = value
        End Set
    End Property
#End Region

#Region "Form events"
    Private Sub RealTimeClockConfiguration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Loading = True

        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath

        Me.chkDstEnabled.Checked = Me.Resource.DstEnabled.Value

        ' Fill the time zone property editor
        LoadTimeZoneInfos()
        ' Binding happens after LoadTimeZoneInfos, so the editor opens on the index already
        ' matched to the resource's stored zone name.
        Me.epeTimeZone.ObjectToBind = Me.m_TempIndexProperty
        If Not Application.ProjectManager.Project.DevicePlatform.SupportsRequirement("TimeSyncService") Then
            Me.lnklConfigureTimeSyncService.Visible = False
        End If

        Loading = False
    End Sub
#End Region

#Region "Methods"
    Private Sub LoadTimeZoneInfos()
        Dim Item As Network.Win.CustomEnumItem
        Dim Index As Integer = 0

        ' clear the dialog fields and the linked object fields
        Me.epeTimeZone.CustomEnumItems.Clear()

        ' Setup the time zone property
        For Each TimeZoneInfo As [Shared].Tools.TimeZoneInfo In [Shared].Tools.TimeZoneInfo.GetTimeZones()
            ' add the time zones info
            ' canot Add(TimeZoneInfo.DisplayName, TimeZoneInfo.DisplayName), values have to be unique
            Item = New Network.Win.CustomEnumItem(Index, TimeZoneInfo.DisplayName, TimeZoneInfo.DisplayName)
            ' The resource's zone name is compared with each zone's standard name, ignoring case;
            ' if none matches, the index property keeps its previous value.
            Me.epeTimeZone.CustomEnumItems.Add(Item)

            ' Set the current time zone index in the device
            If String.Equals(TimeZoneInfo.StandardName, Me.Resource.TimeZoneName.Value, StringComparison.InvariantCultureIgnoreCase) Then
                ' set the selected index
                Me.m_TempIndexProperty.Value = Index
            End If
            ' Index counts every zone, so item value N stands for GetTimeZones()(N); for example,
            ' the third zone gets value 2.
            Index += 1
        Next

    End Sub

    Protected Overrides Sub SendConfigurationToDevice()
        ' the resource is up to date, send the data
        ' Dst ON/OFF
        WriteUtcOffsetFromTimezone()
        Me.Resource.DstEnabled.Value = Me.chkDstEnabled.Checked
        MyBase.SendConfigurationToDevice()
    End Sub
#End Region

#Region "Read device time (not device time sync service)"
    Private Sub btnReadDateTime_Click(sender As Object, e As EventArgs) Handles btnReadDateTime.Click
        Dim Bacnet As IBacnetService = Me.Application.DevicePlatform.Device.GetService(Of IBacnetService)()
        Dim DateTime As DateTime, Time As DateTime

        ' Both properties are refreshed from the device first, so the text shows device values;
        ' the date and time come from separate properties and are joined as strings.
        Bacnet.DeviceObject.LocalDateProperty.RefreshValue()
        Bacnet.DeviceObject.LocalTimeProperty.RefreshValue()
        DateTime = Bacnet.DeviceObject.LocalDate.ToSystemDate()
        Time = Bacnet.DeviceObject.LocalTime.ToSystemDate()

        Me.txtDateTime.Text = DateTime.ToLongDateString & " " & Time.ToLongTimeString
    End Sub

    Private Sub btnSynchronize_Click(sender As Object, e As EventArgs) Handles btnSynchronize.Click
        Dim bacnet As IBacnetService = Me.Application.DevicePlatform.Device.GetService(Of IBacnetService)()

        ' the resource is up to date, send the data
        WriteUtcOffsetFromTimezone()

        ' Write properties (new offset)
        Me.Resource.UtcOffset.Save()
        ' The offset and zone name are written before UpdateUtcOffsetPropertyFromResource and
        ' SynchronizeDateTime run.
        Me.Resource.TimeZoneName.Save()

        ' Update DstMinuteOffset to the new UtcOffset
        Me.Resource.UpdateUtcOffsetPropertyFromResource()

        ' synchronize the date time
        bacnet.SynchronizeDateTime(False)

        ' Reads the device clock back so the text box shows the result of the synchronization.
        Me.btnReadDateTime.PerformClick()
    End Sub
#End Region

#Region "Layout"

    ''' <summary>
    ''' Converts the editor's screen x position to client coordinates so the panel lines up with the
    ''' editor controls.
    ''' </summary>
    Protected Overrides Sub OnObjectBindingDone()
        ' Location of Sync
        Me.pnlDateTime.Left = PointToClient(New Point(Me.epeTimeZone.EditorControlsLeftScreen, 0)).X
    End Sub
#End Region

#Region "Time zone name & order"
    Private Sub WriteUtcOffsetFromTimezone()
        ' Bias goes to UtcOffset and StandardName, not the display name, goes to TimeZoneName,
        ' which is what LoadTimeZoneInfos matches on later.
        Dim Infos As [Shared].Tools.TimeZoneInfo = [Shared].Tools.TimeZoneInfo.GetTimeZones()(CInt(Me.m_TempIndexProperty.Value))
        CType(Me.Resource.UtcOffset, Model.Configuration.ScalarProperty).Value = Infos.Bias
        Me.Resource.TimeZoneName.Value = Infos.StandardName
    End Sub

    Private Sub lnklConfigureTimeSyncService_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnklConfigureTimeSyncService.LinkClicked
        Using Dialog As New TimeSyncServiceConfiguration
            Dialog.Application = Me.Application
            ' The dialog edits a newly created inactive automatic time sync resource rather than
            ' this form's resource.
            Dialog.Resource = Application.ProjectManager.Project.ResourceManager.CreateInactiveResource(GetType(BacnetAutomaticTimeSyncResource), 0)
            Dialog.ShowDialog()
        End Using
    End Sub

    Private Sub m_TempIndexProperty_ValueChanged(sender As Object, e As [Shared].Properties.PropertyValueChangedEventArgs) Handles m_TempIndexProperty.ValueChanged
        If Not Me.Loading Then
            Me.WriteUtcOffsetFromTimezone()

            ' Dst is disabled if it is the case for the selected timezone
            Me.chkDstEnabled.Checked = Me.Resource.DstEnabled.Value
        End If
    End Sub

#End Region

    Public Overrides Sub RefreshValue()
        MyBase.RefreshValue()

        ' After the base refresh, the checkbox and the zone index are matched again to the
        ' refreshed resource values.
        Me.chkDstEnabled.Checked = Me.Resource.DstEnabled.Value
        LoadTimeZoneInfos()
    End Sub

End Class
End Namespace
