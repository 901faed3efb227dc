Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Tools

''' <summary>
''' Static class that will be used to validate EnOcean specific enum resource usage
''' </summary>
Public NotInheritable Class EnOceanValidationHelper

    ''' <summary>
    ''' Validates the provided enOcean specific enumeration property of provided resource usage info
    ''' is only containing allowed values.
    ''' </summary>
    ''' <param name="info">The dock resource usage info to validate.</param>
    ''' <param name="resource">The resource usage info to validate.</param>
    Public Shared Sub ValidateEnOceanEnumPropertyValues(ByVal info As EnOceanDeviceInputInfo, ByVal resource As ResourceUsageInfo)
        ' A Nothing info means there is nothing to check, and no exception is raised.
        If Not info Is Nothing Then
            For Each propertyInfo As EnOceanDeviceInputPropertyInfo In info.DeviceProperties
                ' Only enum properties shown to the user are checked. Hidden properties and
                ' other property types always pass.
                If propertyInfo.IsVisibleToUser Then
                    Select Case propertyInfo.Type
                        Case EnOceanDeviceInputPropertyType.Enum
                            Dim enumProperty As Braretix.Shared.Properties.ObjectProperty = ObjectTools.GetObjectFromQuery(resource, propertyInfo.BoundProperty)

                            ' If the bound property cannot be found on the resource, the check
                            ' is skipped rather than failed.
                            If Not enumProperty Is Nothing Then
                                Dim propertyValueFound As Boolean = False

                                For Each enumPropertyInfoValue As KeyValuePair(Of Double, String) In propertyInfo.EnumerationValues
                                    If TypeOf enumProperty.Value Is IConvertible Then
                                        Try
                                            ' Values are compared as Double in the invariant
                                            ' culture, so the string "2" matches key 2.0; the
                                            ' match must be exact. A value that cannot be
                                            ' converted counts as no match. A value that is not
                                            ' IConvertible never matches, so it always throws.
                                            If CType(enumProperty.Value, IConvertible).ToDouble(System.Globalization.CultureInfo.InvariantCulture).Equals(enumPropertyInfoValue.Key) Then
                                                propertyValueFound = True
                                            End If
                                        Catch ex As Exception

                                            ' We ignore the value
                                        End Try
                                    End If
                                Next
                                ' An empty EnumerationValues list makes every value invalid.
                                If Not (propertyValueFound) Then
                                    Throw New InvalidConfigurationException(String.Format("The {0} value '{1}' is not valid.", enumProperty.DisplayName, enumProperty.Value))
                                End If

                            End If
                    End Select
                End If
            Next
        End If
    End Sub

End Class
