' Holds the state a firmware upgrade wizard shares between its steps: the chosen devices, the
' per-device upgrade results, the force and network-loaded flags, and the firmware file.
' SaveUpgradeResultsToFile turns the collected results into a delimited text report, using the
' current culture's list separator and quoting free text through QuoteCsvField. GetDeviceVersion
' asks a device for its firmware version over its BACnet service, using the version identifier of
' the current firmware file, so FirmwareFile must be set before it is called. The list properties
' hand out the backing lists themselves, so callers that edit them edit the shared state.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet.Services
Imports Braretix.Gpl.Model.Platforms.Bacnet
Imports Braretix.Shared.Runtime
Imports System.IO
Imports System.Globalization
Imports System.Text

Namespace UIPlatforms.Bacnet.FirmwareUpgrade
    Public Class UpgradeFirmwareWizardData
        ''' <summary>
        ''' Devices picked for the upgrade; starts empty rather than Nothing, so callers can add to
        ''' it without assigning a list first.
        ''' </summary>
        Private m_SelectedDevices As New List(Of IDevice)
        ''' <summary>
        ''' One result entry per processed device; SaveUpgradeResultsToFile writes one report row
        ''' per entry, in list order.
        ''' </summary>
        Private m_DeviceUpdateInfo As New List(Of UpgradeFirmwareResults)
        Private m_ForceUpdate As Boolean = False
        Private m_NetworkLoaded As Boolean = False
        Private m_FirmwareBinaryFileInfo As FileInfo
        Private m_FirmwareVersion As Version
        Private m_FileModelID As Byte
        Private m_FirmwareFile As FirmwareFile

        ''' <summary>
        ''' Get and Set pass the list reference through without copying it.
        ''' </summary>
        Public Property SelectedDevices As List(Of IDevice)
            Get
                Return m_SelectedDevices
            End Get
            Set(value As List(Of IDevice))
                m_SelectedDevices = value
            End Set
        End Property

        Public Property DeviceUpdateInfo As List(Of UpgradeFirmwareResults)
            Get
                Return m_DeviceUpdateInfo
            End Get
            Set(value As List(Of UpgradeFirmwareResults))
                m_DeviceUpdateInfo = value
            End Set
        End Property

        Public Property ForceUpdate As Boolean
            Get
                Return m_ForceUpdate
            End Get
            Set(value As Boolean)
                m_ForceUpdate = value
            End Set
        End Property

        Public Property NetworkLoaded As Boolean
            Get
                Return m_NetworkLoaded
            End Get
            Set(value As Boolean)
                m_NetworkLoaded = value
            End Set
        End Property

        Public Property FirmwareFile As FirmwareFile
            Get
                Return m_FirmwareFile
            End Get
            Set(value As FirmwareFile)
                m_FirmwareFile = value
            End Set
        End Property

        ''' <summary>
        ''' Writes a header plus one row per result, with ten columns each, separated by the current
        ''' culture's list separator, so the same data gives different files under different
        ''' regional settings.
        ''' </summary>
        Public Sub SaveUpgradeResultsToFile(ByVal filename As String)
            Dim sb As New System.Text.StringBuilder

            sb.Append("Device path")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            sb.Append("Device name")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            sb.Append("Device status")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            sb.Append("Status informwations")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            sb.Append("Addtionnal info")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            sb.Append("Start date and time")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            sb.Append("End date and time")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            sb.Append("Elapsed time")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            sb.Append("Previous version")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            sb.Append("Current version")
            sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            ' Removes one character, the separator appended after the last header column, before
            ' the line break.
            sb.Remove(sb.Length - 1, 1)
            sb.Append(System.Environment.NewLine)

            For Each DeviceInfo As UpgradeFirmwareResults In m_DeviceUpdateInfo
                sb.Append(QuoteCsvField(DeviceInfo.DevicePath))
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                sb.Append(QuoteCsvField(DeviceInfo.DeviceName))
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' The status is written as its enum member name and is not quoted.
                sb.Append(System.Enum.GetName(GetType(UpgradeStatus), DeviceInfo.DeviceStatus))
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                sb.Append(QuoteCsvField(DeviceInfo.StatusDescription))
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                If Not String.IsNullOrEmpty(DeviceInfo.AdditionnalInfo) Then
                    sb.Append(QuoteCsvField(DeviceInfo.AdditionnalInfo))
                Else
                    sb.Append("N/A")
                End If
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' Dates use a fixed pattern, so they read the same under any culture, e.g.
                ' 2024-03-05 14:07:09.
                sb.Append(String.Format("{0}", DeviceInfo.DateTimeStarted.ToString("yyyy-MM-dd HH:mm:ss")))
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                sb.Append(String.Format("{0}", DeviceInfo.DateTimeEnded.ToString("yyyy-MM-dd HH:mm:ss")))
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' Elapsed seconds with one decimal, e.g. start 10:00:00 and end 10:01:30.5 give
                ' 90.5s; the decimal mark follows the current culture.
                sb.Append(String.Format("{0:0.0}s", DeviceInfo.DateTimeEnded.Subtract(DeviceInfo.DateTimeStarted).TotalSeconds))
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' A missing version is written as N/A rather than as an empty field.
                If DeviceInfo.PreviousVersion Is Nothing = False Then
                    sb.Append(DeviceInfo.PreviousVersion.ToString())
                Else
                    sb.Append("N/A")
                End If
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                If DeviceInfo.AfterUpgradeVersion Is Nothing = False Then
                    sb.Append(DeviceInfo.AfterUpgradeVersion.ToString())
                Else
                    sb.Append("N/A")
                End If
                sb.Append(CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' Drops the separator left after the final column of the row.
                sb.Remove(sb.Length - 1, 1)
                sb.Append(System.Environment.NewLine)
            Next

            Try
                ' Trim strips the newline after the last row. A write failure is logged and not
                ' rethrown, so the caller gets no signal that the file wasn't written.
                File.WriteAllText(filename, sb.ToString.Trim)
            Catch ex As Exception
                ErrorManager.LogError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Sends a one-byte private data request of type Version, carrying the firmware file's
        ''' version identifier, and parses the ASCII reply as a Version.
        ''' </summary>
        Public Function GetDeviceVersion(ByVal device As Braretix.Network.Data.IDevice) As Version
            ' This array is replaced by the reply from SendPrivateData, so its size doesn't limit
            ' the reply.
            Dim versionBytes(10) As Byte

            Dim oids(0) As Byte
            oids(0) = FirmwareFile.FirmwareUpgradeComponent.VersionId

            Try
                Dim bacServ As Braretix.Network.Data.Bacnet.Services.IBacnetService = device.GetService(Of Braretix.Network.Data.Bacnet.Services.IBacnetService)()
                versionBytes = bacServ.SendPrivateData(Braretix.Gpl.Model.Configuration.Bacnet.BacnetPrivateDataType.Version, oids)

                ' The reply must read as a dotted version, e.g. the bytes of "1.2.3" give 1.2.3;
                ' any other text throws and falls to the catch.
                Dim version As New Version(System.Text.Encoding.ASCII.GetString(versionBytes))

                Return version
            Catch ex As Exception
                ' A failed request or an unparseable reply is reported as 0.0 instead of throwing,
                ' so callers can't tell that apart from a device that reports 0.0.
                Return New Version(0, 0)
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing as an empty string. Wraps a value in double quotes and doubles its inner
        ''' quotes when it holds the list separator, a quote, CR or LF, e.g. say "hi" becomes "say
        ''' ""hi""".
        ''' </summary>
        Private Shared Function QuoteCsvField(ByVal value As String) As String
            If value Is Nothing Then Return String.Empty
            If value.Contains(CultureInfo.CurrentCulture.TextInfo.ListSeparator) OrElse value.Contains("""") OrElse value.Contains(vbCr) OrElse value.Contains(vbLf) Then
                Return """" & value.Replace("""", """""") & """"
            End If
            Return value
        End Function
    End Class


End Namespace
