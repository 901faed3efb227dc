' Fills a read-only information form from the platform assigned through Platform, which must be
' set before the form is shown. When the form appears it copies the project's compilation and
' backup details into text boxes, writing "N/A" for unset values. It then refreshes and displays
' the device's firmware version and its hardware info. On load it points the help provider at the
' application's help file.
Imports Braretix.Gpl.Info.Odm
Imports Braretix.Gpl.Model
Imports Braretix.Network.Data.Lon

Namespace UIPlatforms.NeuronChip
Public Class DeviceInformation

#Region " Fields "

    ''' <summary>
    ''' Read only by the Shown handler, which casts it to NeuronChipPlatform and its Device to
    ''' LonDevice without checking, so another type throws InvalidCastException and Nothing fails on
    ''' the first member access.
    ''' </summary>
    Private m_Platform As Model.Platforms.Platform

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets or sets the current platform
    ''' </summary>
    Public Property Platform() As Model.Platforms.Platform
        Get
            Return Me.m_Platform
        End Get
        Set(ByVal value As Model.Platforms.Platform)
            Me.m_Platform = value
        End Set
    End Property

#End Region

#Region " Event Handlers "
    ''' <summary>
    ''' Values are read when the form is displayed, not when Platform is assigned, so any later
    ''' change to the project info is picked up up to that point.
    ''' </summary>
    Private Sub DeviceInformation_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        'Compilation Info
        If CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.CompilationDate = CType(Nothing, Date) Then
            ' An unset date equals CType(Nothing, Date), which is Date.MinValue, so it is shown as
            ' N/A instead of being converted.
            Me.txtCompilationDate.Text = "N/A"
        Else
            ' ToLocalTime assumes UTC unless the value's Kind is Local, and the resulting Date
            ' becomes text through an implicit culture-based conversion.
            Me.txtCompilationDate.Text = CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.CompilationDate.ToLocalTime()
        End If

        If String.IsNullOrEmpty(CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.CompilationUser) Then
            ' Nothing and an empty string both count as missing.
            Me.txtCompilationUser.Text = "N/A"
        Else
            Me.txtCompilationUser.Text = CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.CompilationUser
        End If

        If String.IsNullOrEmpty(CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.CompilationComputerName) Then
            Me.txtCompilationComputer.Text = "N/A"
        Else
            Me.txtCompilationComputer.Text = CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.CompilationComputerName
        End If

        'Backup Info
        If CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.BackupDate = CType(Nothing, Date) Then
            Me.txtBackupDate.Text = "N/A"
        Else
            Me.txtBackupDate.Text = CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.BackupDate.ToLocalTime()
        End If

        If String.IsNullOrEmpty(CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.BackupUser) Then
            Me.txtBackupUser.Text = "N/A"
        Else
            Me.txtBackupUser.Text = CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.BackupUser
        End If

        If String.IsNullOrEmpty(CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.BackupComputerName) Then
            Me.txtBackupComputer.Text = "N/A"
        Else
            Me.txtBackupComputer.Text = CType(Me.m_Platform, Braretix.Gpl.Model.Platforms.NeuronChip.NeuronChipPlatform).ProjectInformation.BackupComputerName
        End If


        'Hardware Info
        Dim l_HardwareInfo As IConfigurationProperty = CType(CType(Me.m_Platform.Device, LonDevice).LonMarkObjects("NodeObject").GetObjectFromQuery(String.Format("ConfigurationProperties:TypeIndex={0}", OdmInfo.HardwareInfoTypeIndex), False), IConfigurationProperty)
        ' The NodeObject configuration property whose TypeIndex equals
        ' OdmInfo.HardwareInfoTypeIndex is refreshed here, before its field nodes are read at the
        ' end of this handler.
        l_HardwareInfo.Refresh()

        'Firmware version
        Me.m_Platform.RefreshDeviceVersion()

        ' RefreshDeviceVersion runs just before, so these values follow that call.
        Me.txtMajorVersion.Text = CStr(Me.m_Platform.DeviceVersion.Major)
        Me.txtMinorVersion.Text = CStr(Me.m_Platform.DeviceVersion.Minor)

        ' For example, MajorVersion 1, MinorVersion 4 and HwType 7 give "v1.4 (7)".
        Me.txtHardwareInfo.Text = String.Format("v{0}.{1} ({2})",
                          l_HardwareInfo.RootFieldNode.Nodes("MajorVersion").Value,
                          l_HardwareInfo.RootFieldNode.Nodes("MinorVersion").Value,
                          l_HardwareInfo.RootFieldNode.Nodes("HwType").Value)
    End Sub

    Private Sub DeviceInformation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath
    End Sub

#End Region

End Class
End Namespace
