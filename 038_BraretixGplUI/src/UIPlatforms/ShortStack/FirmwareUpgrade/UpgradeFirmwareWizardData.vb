' Holds the state that the firmware-upgrade wizard pages share: the selected devices, a force
' flag, a network-loaded flag, the firmware file and the per-device results. The wizard form
' stores one instance with SetData, and each page reads it with GetData, so every page sees the
' same lists. SaveUpgradeResultsToFile turns DeviceUpdateInfo into a delimited text file with one
' header line and one line per result. Text fields go through QuoteCsvField so that separators,
' quotes and line breaks inside values do not break the columns.
Imports System.Text

Imports Braretix.Gpl.Model.Platforms.ShortStack

Imports Braretix.Network.Data
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.ShortStack.FirmwareUpgrade

    ' Définit les données par défaut du wizard pour la mise à jour du firmware
    Public Class UpgradeFirmwareWizardData
        ''' <summary>
        ''' Created empty, so readers get an empty list rather than Nothing unless a setter replaces
        ''' it.
        ''' </summary>
        Private m_SelectedDevices As List(Of IDevice) = New List(Of IDevice)
        ''' <summary>
        ''' Report builds its grid rows from this list, and the CSV export writes its lines from it
        ''' in the same order.
        ''' </summary>
        Private m_DeviceUpdateInfo As List(Of UpgradeFirmwareResults) = New List(Of UpgradeFirmwareResults)
        Private m_ForceUpdate As Boolean = False
        Private m_NetworkLoaded As Boolean = False

        Private m_FirmwareBinaryFileInfo As System.IO.FileInfo
        Private m_FirmwareVersion As Version
        Private m_FileModelID As Byte

        Private m_FirmwareFile As FirmwareFile

        Public Property SelectedDevices() As List(Of IDevice)
            Get
                Return m_SelectedDevices
            End Get
            Set(ByVal value As List(Of IDevice))
                m_SelectedDevices = value
            End Set
        End Property

        Public Property DeviceUpdateInfo() As List(Of UpgradeFirmwareResults)
            Get
                Return m_DeviceUpdateInfo
            End Get
            Set(ByVal value As List(Of UpgradeFirmwareResults))
                m_DeviceUpdateInfo = value
            End Set
        End Property

        Public Property ForceUpdate() As Boolean
            Get
                Return m_ForceUpdate
            End Get
            Set(ByVal value As Boolean)
                m_ForceUpdate = value
            End Set
        End Property

        Public Property NetworkLoaded() As Boolean
            Get
                Return m_NetworkLoaded
            End Get
            Set(ByVal value As Boolean)
                m_NetworkLoaded = value
            End Set
        End Property

        Public Property FirmwareFile() As FirmwareFile
            Get
                Return m_FirmwareFile
            End Get
            Set(ByVal value As FirmwareFile)
                m_FirmwareFile = value
            End Set
        End Property

        ' Sauvegarde dans un fichier csv, le résultat de l'upgrade
        Public Sub SaveUpgradeResultsToFile(filename As String)
            Dim builder As StringBuilder = New StringBuilder
            builder.Append("Device path")
            ' The separator is the current culture's list separator (a comma in many cultures, a
            ' semicolon in others), so the file opens in spreadsheet tools set up for that locale.
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            builder.Append("Device name")
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            builder.Append("Device status")
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            builder.Append("Status informwations")
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            builder.Append("Addtionnal info")
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            builder.Append("Start date and time")
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            builder.Append("End date and time")
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            builder.Append("Elapsed time")
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            builder.Append("Previous version")
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            builder.Append("Current version")
            builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
            ' Removes the single character left by the separator appended after the last header.
            builder.Remove((builder.Length - 1), 1)
            builder.Append(System.Environment.NewLine)
            ' An empty list produces a file holding only the header line.
            For Each UpgradeResult As UpgradeFirmwareResults In m_DeviceUpdateInfo
                builder.Append(QuoteCsvField(UpgradeResult.DevicePath))
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                builder.Append(QuoteCsvField(UpgradeResult.DeviceName))
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' The status is written as its enum member name, unquoted.
                builder.Append([Enum].GetName(GetType(UpgradeStatus), UpgradeResult.DeviceStatus))
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                builder.Append(QuoteCsvField(UpgradeResult.StatusDescription))
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' Both Nothing and "" print as "N/A", so an empty cell never appears in this
                ' column.
                If Not String.IsNullOrEmpty(UpgradeResult.AdditionnalInfo) Then
                    builder.Append(QuoteCsvField(UpgradeResult.AdditionnalInfo))
                Else
                    builder.Append("N/A")
                End If
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' A fixed, culture-independent pattern, e.g. 2:05:07 PM on 3 March 2021 becomes
                ' "2021-03-03 14:05:07".
                builder.Append(String.Format("{0}", UpgradeResult.DateTimeStarted.ToString("yyyy-MM-dd HH:mm:ss")))
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                builder.Append(String.Format("{0}", UpgradeResult.DateTimeEnded.ToString("yyyy-MM-dd HH:mm:ss")))
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' The total seconds are rounded to one decimal with a trailing "s": a start of
                ' 10:00:00 and an end of 10:01:30.54 gives 90.54 s, written as "90.5s".
                builder.Append(String.Format("{0:0.0}s", UpgradeResult.DateTimeEnded.Subtract(UpgradeResult.DateTimeStarted).TotalSeconds))
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                If Not UpgradeResult.PreviousVersion Is Nothing Then
                    builder.Append(UpgradeResult.PreviousVersion.ToString())
                Else
                    builder.Append("N/A")
                End If
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                If Not UpgradeResult.AfterUpgradeVersion Is Nothing Then
                    builder.Append(UpgradeResult.AfterUpgradeVersion.ToString())
                Else
                    builder.Append("N/A")
                End If
                builder.Append(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)
                ' As for the header, the last character, the trailing separator, is dropped before
                ' the newline.
                builder.Remove(builder.Length - 1, 1)
                builder.Append(System.Environment.NewLine)
            Next
            Try
                ' Trim removes the final newline, so the file does not end with an empty line.
                System.IO.File.WriteAllText(filename, builder.ToString().Trim)
            Catch ex As Exception
                ' A write failure is only logged; the exception is not rethrown, so the caller and
                ' the user see no error.
                ErrorManager.LogError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Quotes a value only when it contains the list separator, a double quote, a CR or an LF,
        ''' and doubles any quotes inside it: with a comma separator, a,"b" becomes "a,""b""", while
        ''' a value without these characters is returned unchanged.
        ''' </summary>
        Private Shared Function QuoteCsvField(value As String) As String
            ' A missing value becomes an empty cell instead of raising an error on Contains.
            If value Is Nothing Then Return String.Empty
            If value.Contains(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator) OrElse value.Contains("""") OrElse value.Contains(vbCr) OrElse value.Contains(vbLf) Then
                Return """" & value.Replace("""", """""") & """"
            End If
            Return value
        End Function

    End Class

End Namespace
