' Writes an IP2EnOceanDeviceResource to controller JSON, using the names from
' IP2EnOceanDeviceResourceJsonAttributeProvider. Every property goes through the base writer
' except DeviceType. Its stored integer is looked up in EnOceanDeviceProfileManager and written as
' the device's equipment profile string.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Model.Configuration.IP2.Synchronization.EnOcean

    ''' <summary>
    ''' Implements an Json Writer for Enocean Device Resource
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2EnOceanDeviceResourceJsonAttributeProvider))>
    Public Class IP2EnOceanDeviceResourceJsonWriter
        Inherits IPResourceJsonWriter

#Region "Public Properties"
        ''' <summary>
        ''' Object to Write
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2EnOceanDeviceResource
            Get
                ' Typed view of the base ObjectToWrite. CType throws if a different type was
                ' stored.
                Return CType(MyBase.ObjectToWrite, IP2EnOceanDeviceResource)
            End Get
            Set(value As IP2EnOceanDeviceResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

#End Region

#Region "Public Methods"

        ''' <inheritdoc/>
        Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
            Return GetType(IP2EnOceanDeviceResource).IsAssignableFrom(objectType)
        End Function

#End Region

#Region "Protected Methods"

        ''' <inheritdoc/>
        Protected Overrides Sub WritePropertyToJObject(ByVal prop As ObjectProperty, ByVal node As JContainer)
            ' A reference test against this resource's DeviceType property object; all other
            ' properties keep the base behavior.
            If prop Is ObjectToWrite.DeviceType Then
                WriteDeviceTypeToJObject(node)
            Else
                MyBase.WritePropertyToJObject(prop, node)
            End If
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Write DeviceType
        ''' </summary>
        ''' <param name="node">Json Node</param>
        Private Sub WriteDeviceTypeToJObject(ByVal node As JContainer)
            Dim deviceType As EnOceanDeviceInfo = EnOceanDeviceProfileManager.GetDeviceInfo(ObjectToWrite.DeviceType.Value)
            ' WriteElementValueFromPath writes at the property's full JSON name, as resolved by
            ' the attribute resolver.
            Dim fullName As String = AttributeResolver.GetJsonPropertyFullName(ObjectToWrite.DeviceType)

            ' Dashes are stripped, so a profile such as A5-02-01 is written as A50201, the plain
            ' hex form the reader converts back.
            JsonTools.WriteElementValueFromPath(node, fullName, deviceType.EquipmentProfile.Replace("-", ""))
        End Sub

#End Region

    End Class
End Namespace
