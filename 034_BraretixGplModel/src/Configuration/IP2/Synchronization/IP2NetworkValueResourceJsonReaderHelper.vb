' Builds regular-expression patterns from the URIs of device REST component requests. Each URI
' template is formatted with named capture groups for device instance, object type, object
' instance and property identifier. A request URI can then be matched and its parts read back by
' group name. The network value overload always anchors the pattern at the end, and the remote
' device overload lets the caller choose.
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Configuration.Synchronization

Namespace Configuration.IP2.Synchronization
    Public Class IP2NetworkValueResourceJsonReaderHelper

#Region "Constants"
        ''' <summary>
        ''' These are the capture group names used in the patterns, and a match exposes each part
        ''' under them.
        ''' </summary>
        Public Const DeviceInstanceGroupName As String = "deviceInstance"
        Public Const ObjectTypeGroupName As String = "objectType"
        Public Const ObjectInstanceGroupName As String = "objectInstance"
        ''' <summary>
        ''' The group is named with this constant's value as written, while its format parameter key
        ''' below is the literal "propertyIdentifier".
        ''' </summary>
        Public Const PropertyIdentifierGroupName As String = "propertyIdentifer"
#End Region

        ''' <summary>
        '''  Gets the rest component request uri pattern, containing valid regex groups names based on the BacnetNetworkValueResource
        '''  Target object type
        ''' </summary>
        ''' <param name="objectToRead"></param>
        ''' <returns></returns>
        Public Shared Function GetUriPattern(objectToRead As IP2BacnetNetworkValueResource, requestName As String) As String
            Dim requestInfo As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromObject(objectToRead.DevicePlatform, objectToRead, requestName)
            ' When no request info is found, Nothing is returned instead of a pattern.
            If requestInfo Is Nothing Then
                Return Nothing
            Else
                Dim parameters As Dictionary(Of String, ComponentFormatParameter) = GetUriPatternFormatParameters()
                ' The trailing "$" anchors the match at the end, so a URI with extra trailing
                ' segments does not match.
                Return String.Format("{0}$", DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(requestInfo.Uri, parameters, True)))
            End If
        End Function

        ''' <summary>
        '''  Gets the rest component request uri pattern of a remote device request; without the end anchor
        '''  when anchorAtEnd is False, so that URIs of the device's objects match too.
        ''' </summary>
        Public Shared Function GetUriPattern(objectToRead As IP2BacnetRemoteDeviceResource, requestName As String, anchorAtEnd As Boolean) As String
            Dim requestInfo As DeviceRestComponentRequestInfo = DeviceRestComponent.GetComponentRequestFromObject(objectToRead.DevicePlatform, objectToRead, requestName)
            If requestInfo Is Nothing Then Return Nothing
            Dim pattern As String = DeviceRestComponent.MakeAbsoluteUri(DeviceRestComponent.FormatParameters(requestInfo.Uri, GetUriPatternFormatParameters(), True))
            ' For example, with anchorAtEnd False, the pattern also matches a longer object URI
            ' that contains the device part.
            Return If(anchorAtEnd, pattern & "$", pattern)
        End Function

        Public Shared Function GetUriPatternFormatParameters() As Dictionary(Of String, ComponentFormatParameter)
            ' Each parameter gets Nothing as its first argument and a capture-group pattern from
            ' the helpers below as its second.
            Return New Dictionary(Of String, ComponentFormatParameter) From {
                 {DeviceInstanceGroupName, New ComponentFormatParameter(Nothing, GetUriPatternFormatParameterDeviceInstance())},
                 {ObjectTypeGroupName, New ComponentFormatParameter(Nothing, GetUriPatternFormatParameterObjectType())},
                 {ObjectInstanceGroupName, New ComponentFormatParameter(Nothing, GetUriPatternFormatParameterObjectInstance())},
                 {"propertyIdentifier", New ComponentFormatParameter(Nothing, GetUriPatternFormatParameterPropertyIdentifier())}
             }
        End Function

        Private Shared Function GetUriPatternFormatParameterDeviceInstance() As String
            ' For example, this yields (?<deviceInstance>\d+), which captures "1234" from a URI
            ' segment "1234".
            Return String.Format("(?<{0}>\d+)", DeviceInstanceGroupName)
        End Function

        Private Shared Function GetUriPatternFormatParameterObjectType() As String
            ' Names from RemoteObjectTypesParameters are joined with "|" ahead of \d+, so the
            ' group accepts either one of those names or a numeric type.
            Return String.Format("(?<{0}>{1}|\d+)", ObjectTypeGroupName, String.Join("|", IP2BacnetNetworkValueResource.RemoteObjectTypesParameters.Values))
        End Function

        Private Shared Function GetUriPatternFormatParameterObjectInstance() As String
            Return String.Format("(?<{0}>\d+)", ObjectInstanceGroupName)
        End Function

        Private Shared Function GetUriPatternFormatParameterPropertyIdentifier() As String
            ' Only digits match, so a property identifier given by name is not captured.
            Return String.Format("(?<{0}>\d+)", PropertyIdentifierGroupName)
        End Function

    End Class
End Namespace
