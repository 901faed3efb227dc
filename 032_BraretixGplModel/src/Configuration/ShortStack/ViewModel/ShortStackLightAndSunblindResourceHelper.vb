' Applies a list of LightAndSunblindPropertyInfo descriptors to the properties of a short-stack
' view model, finding each property by its BoundProperty name. For every descriptor it configures
' units and, where the rules allow, a default value. Descriptors marked Visible also get a display
' name, a category, browsability, a converted range and, for enum types, their choice list. An
' exception on one descriptor is logged, and the loop moves on to the next. The class only has
' shared members and a private constructor, so callers use it without an instance.
Imports System.ComponentModel
Imports System.Globalization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace Configuration.ShortStack.ViewModel
    Public Class ShortStackLightAndSunblindResourceHelper
        Public Const BaseIndexOffset As Integer = 8000
        Public Const ModuleIndexOffset As Integer = 100
        Public Const ModuleInputIndexOffset As Integer = 10
        Public Const ModuleInputResourceLimit As Integer = 16
        Public Const LightOutputIndexOffset As Integer = 20
        Public Const LightOutputResourceLimit As Integer = 8
        Public Const SunblindOutputIndexOffset As Integer = 30
        Public Const SunblindOutputResourceLimit As Integer = 8

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Entry point used by view models such as the light output one after their view properties
        ''' exist, since descriptors naming a property not yet added are skipped.
        ''' </summary>
        Public Shared Sub ConfigureProperties(ByVal resource As ShortStackResourceViewModel, ByVal propertiesInfo As List(Of LightAndSunblindPropertyInfo))
            For Each propertyInfo In propertiesInfo
                Try
                    Dim prop = resource.Properties.Item(propertyInfo.BoundProperty)
                    If prop Is Nothing Then
                        Continue For
                    End If

                    ' The new-resource and deserialization flags decide below whether a stored
                    ' value may be overwritten with the descriptor's default.
                    ConfigureSystemProperties(prop, propertyInfo, resource.ModelResource.IsNew, resource.ModelResource.Project.InDeserializationProcess)

                    If propertyInfo.Visible Then
                        ConfigureUserProperties(prop, propertyInfo, resource.ModelResource.ResourceManager.Project.MeasurementSystem)
                    End If
                Catch ex As Exception
                    ' Logging inside the loop keeps one malformed descriptor, for example an
                    ' unparsable unit id, from stopping the remaining descriptors.
                    ErrorManager.LogError(ex)
                End Try
            Next
        End Sub

        Private Shared Sub ConfigureSystemProperties(ByVal prop As ObjectProperty, ByVal info As LightAndSunblindPropertyInfo, ByVal isNewResource As Boolean, ByVal isDeserializing As Boolean)
            Dim realProp = TryCast(prop, IPropertyWithUnits)
            ' Only generic properties that implement IPropertyWithUnits get units. Unit ids are
            ' numbers turned to text, and Enum.Parse accepts numeric text, so each id becomes the
            ' EngineeringUnits value with that number.
            If prop.GetType().IsGenericType AndAlso realProp IsNot Nothing Then
                ' The Profile.PropertyWithUnits is generic, its wrapped type is set with the default base unit
                realProp.FreezeUnits = False

                ' Set the base Unit type first with the default value for this property
                realProp.SetBaseUnits(UnitsManager.GetUnit(System.Enum.Parse(GetType(EngineeringUnits), CStr(info.BaseUnitId))))

                ' First set the base units, then the property's own units.
                realProp.Units = UnitsManager.GetUnit(System.Enum.Parse(GetType(EngineeringUnits), CStr(info.UnitId)))

                ' Units are frozen again once both base and display units are set.
                realProp.FreezeUnits = True
            End If

            ' While deserializing, stored values are kept as loaded. Otherwise a default is
            ' written only if it is forced, if the property is hidden (the user cannot have edited
            ' it), or if the resource is new, so visible values the user edited survive.
            If Not isDeserializing AndAlso info.DefaultValue IsNot Nothing Then
                If info.ForceDefaultValue OrElse Not info.Visible OrElse isNewResource Then
                    Dim value As Double
                    Dim defaultValueAttribute As DefaultValueAttribute
                    ' Numeric text is parsed with the invariant culture, so "2.5" becomes the
                    ' Double 2.5 on any locale; text that does not parse is kept as the original
                    ' object.
                    If Double.TryParse(CStr(info.DefaultValue), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then
                        defaultValueAttribute = New DefaultValueAttribute(value)
                    Else
                        defaultValueAttribute = New DefaultValueAttribute(info.DefaultValue)
                    End If

                    ' The attribute must be added before ResetToDefault, which takes its value
                    ' from it; Save then persists the reset value.
                    prop.AddAttribute(defaultValueAttribute)
                    prop.ResetToDefault()
                    prop.Save()
                End If
            End If
        End Sub

        Private Shared Sub ConfigureUserProperties(ByVal prop As ObjectProperty, ByVal info As LightAndSunblindPropertyInfo, ByVal measurementSystem As MeasurementSystem)

            ' An empty or missing Tag puts the property under "General", and
            ' BrowsableAttribute(True) makes visible any property declared with Browsable(False).
            prop.AddAttribute(New DisplayNameAttribute(info.Name), True)
            prop.AddAttribute(New CategoryAttribute(If(String.IsNullOrEmpty(info.Tag), "General", info.Tag)), True)
            prop.AddAttribute(New BrowsableAttribute(True), True)

            ' Configure the range and validation
            If info.MinimumValue <> Double.MinValue AndAlso info.MaximumValue <> Double.MaxValue Then
                ' A range is added only when both bounds differ from the Double.MinValue and
                ' Double.MaxValue sentinels; a descriptor with one open bound gets no range at
                ' all.
                Dim rangeMin = info.MinimumValue
                Dim rangeMax = info.MaximumValue
                ' When display and base units differ, the bounds are read as values in the base SI
                ' or US unit of the display unit's group, depending on the project's measurement
                ' system, and are converted into the base unit. If either unit lookup returns
                ' Nothing, the bounds are used unconverted.
                If info.BaseUnitId <> info.UnitId Then
                    Dim baseUnit As Unit = UnitsManager.GetUnit(System.Enum.Parse(GetType(EngineeringUnits), CStr(info.BaseUnitId)))
                    Dim unit As Unit
                    If measurementSystem = MeasurementSystem.Metric Then
                        unit = UnitsManager.GetUnit(System.Enum.Parse(GetType(EngineeringUnits), CStr(info.UnitId))).Group.BaseSiUnit
                    Else
                        unit = UnitsManager.GetUnit(System.Enum.Parse(GetType(EngineeringUnits), CStr(info.UnitId))).Group.BaseUsUnit
                    End If
                    If baseUnit IsNot Nothing AndAlso unit IsNot Nothing Then
                        rangeMin = UnitsManager.ConvertValue(info.MinimumValue, unit, baseUnit)
                        rangeMax = UnitsManager.ConvertValue(info.MaximumValue, unit, baseUnit)
                    End If
                End If
                prop.AddAttribute(New RangeAttribute(rangeMin, rangeMax, False))
            End If

            ' Configure the enumeration
            If info.Type = LightAndSunblindPropertyType.Enum Then
                ' The lambda captures info and rebuilds the list from its EnumerationValues key
                ' and value pairs on each call, ignoring the property passed in.
                prop.AddAttribute(New CustomEnumProviderAttribute(Function(objProp)
                                                                      Dim enumeration As List(Of PropertyEnumMember) = New List(Of PropertyEnumMember)
                                                                      For Each [option] In info.EnumerationValues
                                                                          enumeration.Add(New PropertyEnumMember([option].Key, [option].Value))
                                                                      Next

                                                                      Return enumeration
                                                                  End Function, True))
            End If
        End Sub
    End Class
End Namespace
