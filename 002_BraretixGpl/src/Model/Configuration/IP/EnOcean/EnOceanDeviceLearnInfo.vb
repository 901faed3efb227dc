Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Text

Namespace Model.Configuration.IP.EnOcean

    ''' <summary>
    ''' Class representing a device type found in the EnOcean network.
    ''' </summary>
    <XmlElementName("Device")>
    <ObjectXmlReader(GetType(EnOceanDeviceLearnInfoXmlReader))>
    <ObjectXmlWriter(GetType(EnOceanDeviceLearnInfoXmlWriter))>
    Public Class EnOceanDeviceLearnInfo
        Inherits [Shared].Properties.Component

        ''' <see cref="[Shared].Properties.Component.Name"/>
        <ReadOnlyProperty(True)>
        <Reportable(True)>
        <Category("General")>
        Public Overrides ReadOnly Property Name As [Shared].Properties.GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the property storing the profile name.
        ''' </summary>
        <Reportable(True)>
        <PropertyDisplayName("Device Type")>
        <Category("EnOcean")>
        Public ReadOnly Property DeviceProfileName As CustomGenericProperty(Of String)
            Get
                Return Properties("DeviceProfileName")
            End Get
        End Property

        ''' <summary>
        ''' Gets the property storing the device type.
        ''' </summary>
        <Browsable(False)>
        <CustomValidator("OnValidateDeviceType", False)>
        Public Overridable ReadOnly Property DeviceType As [Shared].Properties.GenericProperty(Of String)
            Get
                Return Properties("DeviceType")
            End Get
        End Property

        ''' <summary>
        ''' Gets the property storing the device ID.
        ''' </summary>
        <Reportable(True)>
        <PropertyDisplayName("Device ID")>
        <Category("EnOcean")>
        <RegexValidator("^[A-Fa-f0-9]{0,8}$", "Invalid hexadecimal Device ID")>
        <MaxLength(8)>
        Public ReadOnly Property DeviceId As [Shared].Properties.GenericProperty(Of String)
            Get
                ' The validator accepts an empty ID as well as up to eight hex digits.
                Return Properties("DeviceId")
            End Get
        End Property

        ''' <summary>
        ''' Gets the property storing the RSSI.
        ''' </summary>
        <Category("EnOcean")>
        <Reportable(True)>
        <Range(-255, 0)>
        <DefaultValue(-255)>
        Public ReadOnly Property RSSI As [Shared].Properties.GenericProperty(Of Short)
            Get
                Return Properties("RSSI")
            End Get
        End Property

        ''' <see cref="[Shared].Properties.Component.InitializeProperties" />
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' DeviceProfileName takes its value from GetDeviceProfileName rather than a stored
            ' value, so it follows DeviceType.
            AddProperty(New CustomGenericProperty(Of String)(Me, "DeviceProfileName", AddressOf GetDeviceProfileName))
            AddProperty(New [Shared].Properties.GenericProperty(Of String)(Me, "DeviceType"))
            AddProperty(New [Shared].Properties.GenericProperty(Of String)(Me, "DeviceId"))
            AddProperty(New [Shared].Properties.GenericProperty(Of Short)(Me, "RSSI"))
        End Sub

        ''' <summary>
        ''' Gets the device profile name found in the EnOceanDeviceProfileManager.
        ''' </summary>
        ''' <returns>The device profile name found in the EnOceanDeviceProfileManager with the search is successful, else the device type value.</returns>
        Private Function GetDeviceProfileName() As String
            ' Unparseable DeviceType text makes GetDeviceType throw here instead of falling back
            ' to the raw value.
            Dim deviceInfo As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(GetDeviceType())

            If deviceInfo IsNot Nothing Then
                Return deviceInfo.Name
            Else 'device type not found
                Return DeviceType.Value
            End If

        End Function

        ''' <summary>
        ''' Validates a device type in string format.
        ''' </summary>
        ''' <param name="prop">Not used.</param>
        ''' <param name="value">The device type.</param>
        ''' <remarks>Throws ArgumentException if device type is not valid.</remarks>
        Protected Sub OnValidateDeviceType(prop As ObjectProperty, value As String)
            Dim numericType As Integer = GetDeviceType(value)
            ' Zero passes as the "no type" value, which also covers an empty string; text that is
            ' neither hex nor integer already throws inside GetDeviceType.
            If EnOceanDeviceProfileManager.GetDeviceInfo(numericType) Is Nothing AndAlso numericType <> 0 Then
                Throw New ArgumentException(String.Format("Unsupported device type '{0}'!", value))
            End If
        End Sub

        ''' <summary>
        ''' Gets the device type in numeric format.
        ''' </summary>
        ''' <param name="value">The device type in string format.</param>
        ''' <returns>The device type in numeric format.</returns>
        ''' <remarks>Accepts hex or integer format. Throws ArgumentException if both fail.</remarks>
        Private Function GetDeviceType(value As String) As Integer
            ' Nothing and "" both map to 0, which also keeps a null string away from
            ' BigEndianToLittleEndian.
            If String.IsNullOrEmpty(value) Then

                Return 0
            End If

            ' Hex is tried first on the byte-reversed text, so decimal-looking strings of up to
            ' eight digits are read as hex: "12" gives 18, "0100" gives 1. Decimal parsing is
            ' reached only when hex fails, e.g. "-5" or more than eight digits. A high first
            ' reversed byte gives a negative result: "000000ff" gives -16777216.
            Dim result As Integer

            'try hexa conversion
            If Integer.TryParse(BigEndianToLittleEndian(value), Globalization.NumberStyles.HexNumber, Nothing, result) Then
                Return result
            ElseIf Integer.TryParse(value, result) Then
                Return result
            End If

            Throw New ArgumentException(String.Format("Device type '{0}' must be hexadecimal or integer value!", value))
        End Function

        ''' <summary>
        ''' Converts a hex big endian value into it's little endian counterpart.
        ''' </summary>
        ''' <example>
        '''     01ff11ae -> ae11ff01
        '''     01f -> 1f00
        ''' </example>
        ''' <param name="bigEndianValue">The hex big endian value to convert.</param>
        ''' <returns>The hex little endian value.</returns>
        Private Function BigEndianToLittleEndian(bigEndianValue As String) As String
            Dim result As New StringBuilder
            Dim buffer As New StringBuilder

            ' A leading "0" pads odd lengths so every pair is whole: "01f" becomes "001f" and then
            ' "1f00".
            If bigEndianValue.Length Mod 2 <> 0 Then
                'big endian value contains an odd number of characters
                buffer.Append("0")
            End If

            For Each c As Char In bigEndianValue
                buffer.Append(c)

                If buffer.Length = 2 Then
                    ' Each completed pair goes to the front, reversing byte order while keeping
                    ' the two digits of each byte in place.
                    result.Insert(0, buffer)
                    buffer.Clear()
                End If
            Next

            Return result.ToString()
        End Function

        ''' <summary>
        ''' Gets the numeric value of <see cref="DeviceType"/> property value.
        ''' </summary>
        ''' <returns>The numeric value of <see cref="DeviceType"/> property value.</returns>
        Public Function GetDeviceType() As Integer
            Return GetDeviceType(DeviceType.Value)

        End Function
    End Class
End Namespace
