' Extends the DALI light-output property handler with power-on level, system-fail level and
' group-membership settings. GetAdjustedPropertiesInfo appends XML-backed property descriptions to
' the base list. HandlePropertyChanged watches the two level-mode properties. When a mode moves
' into or out of SpecificLevel, the matching level description is rebuilt and reapplied through
' BacnetIPLightAndSunblindResourceHelper.ConfigureProperty, so its element name and forceValue
' follow the mode. Each description is built in its own new XmlDocument and wrapped in a
' LightAndSunblindPropertyInfo.
Imports RALNEZO.Gpl.Model.Configuration.SharedEnums
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
    Public Class BacnetIPLightOutputAddressableDaliPropertyChangeHandler
        Inherits BacnetIPLightOutputDaliPropertyChangeHandler

        Private Const DimmingLevelModeLastLevel As Integer = -1
        ''' <summary>
        ''' Written as the default "value" of the group-membership property, so a new output starts
        ''' with the value 0.
        ''' </summary>
        Private Const DaliLightGroupNoLightGroup As Integer = 0

        Public Sub New(resource As BacnetIPLightOutputResource)
            MyBase.New(resource)
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Function GetAdjustedPropertiesInfo() As List(Of LightAndSunblindPropertyInfo)
            ' The five extra descriptions are appended after the base class's list in a fixed
            ' order, and the list returned by the base is extended in place.
            Dim allProperties As List(Of LightAndSunblindPropertyInfo) = MyBase.GetAdjustedPropertiesInfo()

            allProperties.Add(GetPowerOnLevelModePropertyInfo())
            ' The level starts at 100 within the range 0.1 to 100. Its element name and forceValue
            ' are taken from PowerOnLevelMode as it stands when this runs.
            allProperties.Add(GetPowerOnLevelPropertyInfo(100, 0.1, 100))
            allProperties.Add(GetSystemFailLevelModePropertyInfo())
            allProperties.Add(GetSystemFailLevelPropertyInfo(100, 0.1, 100))
            allProperties.Add(GetDaliLightGroupsPropertyInfo())

            Return allProperties
        End Function

        ''' <inheritdoc/>
        Public Overrides Sub HandlePropertyChanged(e As ResourcePropertyChangedEventArgs)
            ' Only the mode properties are handled here. The base handler still runs for every
            ' event, including ones ShouldHandleChange rejects.
            If Resource.ShouldHandleChange(e) Then
                Dim isManualChange As Boolean = Resource.ManualChange
                ' ConfigureProperty runs while ManualChange is True. The earlier value is saved
                ' and restored in Finally, so an exception or a nested call cannot leave the flag
                ' changed.
                Resource.ManualChange = True
                Try

                    Select Case True
                        Case e.RootEvent.Property Is Resource.PowerOnLevelMode
                            OnPowerOnLevelModeChanged(e)
                        Case e.RootEvent.Property Is Resource.SystemFailLevelMode
                            OnSystemFailLevelModeChanged(e)
                    End Select
                Finally
                    Resource.ManualChange = isManualChange
                End Try
            End If

            MyBase.HandlePropertyChanged(e)
        End Sub

        Private Sub OnPowerOnLevelModeChanged(e As ResourcePropertyChangedEventArgs)
            ' The two booleans are compared with <>, which acts as an exclusive-or. For example, a
            ' change from any other mode to SpecificLevel gives False <> True and rebuilds the
            ' property. A change between two modes that are both not SpecificLevel gives False <>
            ' False and does nothing.
            If (e.OldValue = LightDimmingLevelMode.SpecificLevel) <> (e.NewValue = LightDimmingLevelMode.SpecificLevel) Then
                'Value percentage to dimming level or dimming level to percentage
                BacnetIPLightAndSunblindResourceHelper.ConfigureProperty(Resource, GetPowerOnLevelPropertyInfo(Resource.PowerOnLevel.Value, 0.1, 100))
            End If
        End Sub

        Private Sub OnSystemFailLevelModeChanged(e As ResourcePropertyChangedEventArgs)
            If (e.OldValue = LightDimmingLevelMode.SpecificLevel) <> (e.NewValue = LightDimmingLevelMode.SpecificLevel) Then
                'Value percentage to dimming level or dimming level to percentage
                BacnetIPLightAndSunblindResourceHelper.ConfigureProperty(Resource, GetSystemFailLevelPropertyInfo(Resource.SystemFailLevel.Value, 0.1, 100))
            End If
        End Sub


        Private Function GetPowerOnLevelModePropertyInfo() As LightAndSunblindPropertyInfo
            Dim node = XmlTools.AppendElement(New Xml.XmlDocument(), "UserProperty")
            XmlTools.SetAttributeValue("type", node, "enum")
            XmlTools.SetAttributeValue("name", node, "Power on level mode")
            XmlTools.SetAttributeValue("bindTo", node, "PowerOnLevelMode")
            XmlTools.SetAttributeValue("values", node, GetEncodedEnumValues(GetType(LightDimmingLevelMode)))
            ' The default mode is written as -1, the same number as DimmingLevelModeLastLevel.
            XmlTools.SetAttributeValue("value", node, (-1).ToString())
            XmlTools.SetAttributeValue("forceValue", node, "True")
            XmlTools.SetAttributeValue("tag", node, "Configuration")
            Return New LightAndSunblindPropertyInfo(node)
        End Function

        Private Function GetPowerOnLevelPropertyInfo(currentValue As Single, minimumValue As Single, maximumValue As Single) As LightAndSunblindPropertyInfo
            Dim node = XmlTools.AppendElement(New Xml.XmlDocument(), GetPowerOnLevelElementName())
            XmlTools.SetAttributeValue("type", node, "numeric")
            XmlTools.SetAttributeValue("name", node, "Power on level")
            XmlTools.SetAttributeValue("bindTo", node, "PowerOnLevel")
            XmlTools.SetAttributeValue("baseUnitId", node, "98")
            XmlTools.SetAttributeValue("unitId", node, "98")
            XmlTools.SetAttributeValue("configUnitId", node, "98")
            XmlTools.SetAttributeValue("minValue", node, minimumValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
            XmlTools.SetAttributeValue("maxValue", node, maximumValue)
            ' An out-of-range level falls back to the maximum rather than the nearest bound. For
            ' example, 150 and 0.05 both become "100". In-range values are formatted with the
            ' invariant culture, so 12.5 becomes "12.5".
            XmlTools.SetAttributeValue("value", node, If(currentValue < minimumValue OrElse currentValue > maximumValue, maximumValue.ToString(), currentValue.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            ' forceValue is "True" exactly when GetPowerOnLevelElementName picks SystemProperty,
            ' that is, whenever the mode is not SpecificLevel.
            XmlTools.SetAttributeValue("forceValue", node, (Resource.PowerOnLevelMode.Value <> LightDimmingLevelMode.SpecificLevel).ToString)
            XmlTools.SetAttributeValue("tag", node, "Configuration")
            Return New LightAndSunblindPropertyInfo(node)
        End Function

        Private Function GetSystemFailLevelModePropertyInfo() As LightAndSunblindPropertyInfo
            Dim node = XmlTools.AppendElement(New Xml.XmlDocument(), "UserProperty")
            XmlTools.SetAttributeValue("type", node, "enum")
            XmlTools.SetAttributeValue("name", node, "System fail level mode")
            XmlTools.SetAttributeValue("bindTo", node, "SystemFailLevelMode")
            XmlTools.SetAttributeValue("values", node, GetEncodedEnumValues(GetType(LightDimmingLevelMode)))
            XmlTools.SetAttributeValue("value", node, (-1).ToString())
            XmlTools.SetAttributeValue("forceValue", node, "True")
            XmlTools.SetAttributeValue("tag", node, "Configuration")
            Return New LightAndSunblindPropertyInfo(node)
        End Function

        Private Function GetSystemFailLevelPropertyInfo(currentValue As Single, minimumValue As Single, maximumValue As Single) As LightAndSunblindPropertyInfo
            Dim node = XmlTools.AppendElement(New Xml.XmlDocument(), GetSystemFailLevelElementName())
            XmlTools.SetAttributeValue("type", node, "numeric")
            XmlTools.SetAttributeValue("name", node, "System fail level")
            XmlTools.SetAttributeValue("bindTo", node, "SystemFailLevel")
            XmlTools.SetAttributeValue("baseUnitId", node, "98")
            XmlTools.SetAttributeValue("unitId", node, "98")
            XmlTools.SetAttributeValue("configUnitId", node, "98")
            XmlTools.SetAttributeValue("minValue", node, minimumValue.ToString(System.Globalization.CultureInfo.InvariantCulture))
            XmlTools.SetAttributeValue("maxValue", node, maximumValue)
            ' Same fallback as the power-on level: any value outside minimumValue to maximumValue
            ' becomes maximumValue.
            XmlTools.SetAttributeValue("value", node, If(currentValue < minimumValue OrElse currentValue > maximumValue, maximumValue.ToString(), currentValue.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            ' Tied to SystemFailLevelMode, matching the choice made in
            ' GetSystemFailLevelElementName.
            XmlTools.SetAttributeValue("forceValue", node, (Resource.SystemFailLevelMode.Value <> LightDimmingLevelMode.SpecificLevel).ToString)
            XmlTools.SetAttributeValue("tag", node, "Configuration")
            Return New LightAndSunblindPropertyInfo(node)
        End Function

        Private Function GetDaliLightGroupsPropertyInfo() As LightAndSunblindPropertyInfo
            Dim node = XmlTools.AppendElement(New Xml.XmlDocument(), "UserProperty")
            XmlTools.SetAttributeValue("type", node, "enum")
            XmlTools.SetAttributeValue("name", node, "Group membership")
            XmlTools.SetAttributeValue("bindTo", node, "DaliLightGroups")
            ' The options come from the DaliLightGroups enum, and the default is
            ' DaliLightGroupNoLightGroup.
            XmlTools.SetAttributeValue("values", node, GetEncodedEnumValues(GetType(DaliLightGroups)))
            XmlTools.SetAttributeValue("restrictive", node, "False")
            XmlTools.SetAttributeValue("value", node, DaliLightGroupNoLightGroup.ToString())
            XmlTools.SetAttributeValue("tag", node, "Groups")
            Return New LightAndSunblindPropertyInfo(node)
        End Function

        ''' <summary>
        ''' For addressable outputs, both the colour and dimming management properties use the
        ''' SystemProperty element.
        ''' </summary>
        Protected Overrides Function GetColorManagementElementName() As String
            Return "SystemProperty"
        End Function

        Protected Overrides Function GetDimmingManagementElementName() As String
            Return "SystemProperty"
        End Function

        Protected Function GetPowerOnLevelElementName() As String
            ' A SpecificLevel mode makes the level a UserProperty. Every other mode makes it a
            ' SystemProperty.
            If Resource.PowerOnLevelMode.Value = LightDimmingLevelMode.SpecificLevel Then
                Return "UserProperty"
            Else
                Return "SystemProperty"
            End If
        End Function

        Protected Function GetSystemFailLevelElementName() As String
            If Resource.SystemFailLevelMode.Value = LightDimmingLevelMode.SpecificLevel Then
                Return "UserProperty"
            Else
                Return "SystemProperty"
            End If
        End Function

        Protected Overrides Function GetEncodedColorManagementEnumValues() As String
            ' Encoded as value=label pairs separated by semicolons, the same format the enum
            ' properties above put in their "values" attribute.
            Return "1=RGB;2=RGBW;3=Tunable white"
        End Function

        Protected Overrides Function GetEncodedDimmingManagementEnumValues() As String
            ' Produces a single pair, "N=Dali transition", where N is the integer value of
            ' LightDimmingManagement.DaliTransition.
            Return String.Format("{0}=Dali transition", CInt(LightDimmingManagement.DaliTransition).ToString())
        End Function

        Protected Overrides Function GetColorManagementDefaultValue() As Integer
            Return LightColorManagement.Rgb
        End Function

    End Class

End Namespace
