Imports System.Xml
Imports System.IO
Imports System.Collections.Generic
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Runtime
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.Common
    ''' <summary>
    ''' Represents the manager class for the EnOcean Device profiles.
    ''' </summary>
    Public NotInheritable Class EnOceanDeviceProfileManager

#Region " Fields "

        Private Shared _DeviceInfo As New EnOceanDeviceGroupInfo
        Private Shared _DeviceEnumerations As New List(Of Enumeration)
        Private Shared _FileVersion As Version

#End Region

#Region " Properties "
        ''' <summary>
        ''' Gets the EnOcean device infos.
        ''' </summary>
        ''' <returns></returns>
        Public Shared ReadOnly Property DeviceInfo() As EnOceanDeviceGroupInfo
            Get
                Return _DeviceInfo
            End Get
        End Property

        ''' <summary>
        ''' Gets the file version.
        ''' </summary>
        ''' <returns></returns>
        Public Shared ReadOnly Property FileVersion() As Version
            Get
                Return _FileVersion
            End Get
        End Property
#End Region

#Region " Constructors "

        ''' <summary>
        ''' Runs once, on first use of any shared member, so every lookup sees profiles from a
        ''' single load. A failed load is only logged, so lookups then work on whatever was read
        ''' before the failure.
        ''' </summary>
        Shared Sub New()
            ReadDeviceProfiles(GeneralSettings.WirelessSensorsFilePath)
        End Sub

        ''' <summary>
        ''' Private so the class is used only through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub
#End Region

#Region " Methods "

        Private Shared Sub ReadDeviceProfiles(ByVal filePath As String)
            Try

                Dim document As New XmlDocument
                document.Load(filePath)
                ' A malformed fileVersion string makes the Version constructor throw, which skips
                ' all groups, devices and enumerations. A missing attribute passes "0.0.0" as the
                ' fallback.
                _FileVersion = New Version(XmlTools.GetAttributeValue("fileVersion", document.SelectSingleNode("WirelessSensors"), "0.0.0"))

                ' Loop through each device element for reading the rest of the device infos and putting
                '  them in the device group list
                For Each deviceNode As XmlNode In document.SelectNodes("/WirelessSensors/WirelessSensorGroup")
                    Dim deviceGroupInfo As New EnOceanDeviceGroupInfo(Nothing, deviceNode)
                    _DeviceInfo.Groups.Add(deviceGroupInfo)
                Next

                ' Loop through each device element for reading the rest of the device infos and putting
                '  them in the device list
                For Each deviceNode As XmlNode In document.SelectNodes("/WirelessSensors/WirelessSensor")
                    Dim deviceInfo As New EnOceanDeviceInfo(Nothing, deviceNode)
                    _DeviceInfo.Devices.Add(deviceInfo)
                Next

                ' Load user enumerations
                Dim enumsNodeList As XmlNodeList = document.SelectNodes("/WirelessSensors/Enumerations/Enumeration")
                For Each enumNode As XmlNode In enumsNodeList
                    Dim enumeration As New Enumeration(enumNode, True)
                    _DeviceEnumerations.Add(enumeration)
                Next
            Catch ex As Exception
                ' Items added before the exception stay in the lists. Nothing is rethrown, and a
                ' later call does not retry the load.
                ErrorManager.LogError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Gets the device info for the specified equipment profile.
        ''' </summary>
        ''' <param name="equipmentProfile">The equipment profile.</param>
        ''' <returns>The device infor if found; otherwise a nothing reference.</returns>
        Public Shared Function GetDeviceInfo(ByVal equipmentProfile As String) As EnOceanDeviceInfo
            Return _DeviceInfo.GetDeviceInfo(equipmentProfile)
        End Function

        ''' <summary>
        ''' Gets the device info for the specified equipment profile.
        ''' </summary>
        ''' <param name="equipmentProfileValue">The equipment profile value.</param>
        ''' <returns>The device infor if found; otherwise a nothing reference.</returns>
        Public Shared Function GetDeviceInfo(ByVal equipmentProfileValue As Integer) As EnOceanDeviceInfo
            Return _DeviceInfo.GetDeviceInfo(equipmentProfileValue)
        End Function

        ''' <summary>
        ''' Gets the device enumeration item for the specified key.
        ''' </summary>
        ''' <param name="key">The key.</param>
        ''' <returns>The enumeration item.</returns>
        Public Shared Function GetDeviceEnumeration(ByVal key As String) As Enumeration
            ' The first key that matches, ignoring case, wins. Nothing is returned when no key
            ' matches.
            For Each enumeration In _DeviceEnumerations
                If (String.Equals(enumeration.Key, key, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return enumeration.Clone
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Converts any EEP value to its respective RORG value.
        ''' </summary>
        ''' <param name="eepIdentifier">The EEP value.</param>
        ''' <returns></returns>
        Public Shared Function GetRORGProfileIdentifier(ByVal eepIdentifier As Integer) As Integer
            ' The low byte selects the code and bits 8 to 23 are kept as they are; higher bits are
            ' dropped. Example: &H020107 gives code 7, which becomes &HA5, so the result is
            ' &H0201A5.
            Dim rorgCode = eepIdentifier And &HFF
            Dim eepValue = eepIdentifier And &HFFFF00

            Dim rorg = rorgCode

            ' Only codes 5, 6 and 7 are remapped; any other low byte passes through unchanged.
            Select Case rorgCode
                Case &H5
                    rorg = &HF6
                Case &H6
                    rorg = &HD5
                Case &H7
                    rorg = &HA5
            End Select

            Return rorg Or eepValue
        End Function

#End Region

    End Class
End Namespace
