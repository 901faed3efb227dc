' Applies data-driven property definitions for light-and-sunblind modules to an already built view
' model. ConfigureProperties walks the definitions and finds each bound property by name. It first
' sets units and, where required, a default value that is saved immediately. Only for visible
' definitions does it then set the display name, category, visibility, range and enum choices. A
' failure on one definition is logged and the loop moves on, so the rest are still applied.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Devices
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports System.ComponentModel

Namespace Configuration.Bacnet.ViewModel
    Public Class BacnetLightAndSunblindResourceHelper

#Region " Fields "

        ''' <summary>
        ''' Public numeric offsets and per-type resource limits, shared as constants for callers.
        ''' </summary>
        Public Const BaseIndexOffset As Integer = 8000
        Public Const ModuleIndexOffset As Integer = 100

        Public Const ModuleInputIndexOffset As Integer = 10
        Public Const ModuleInputResourceLimit As Integer = 16

        Public Const LightOutputIndexOffset As Integer = 20
        Public Const LightOutputResourceLimit As Integer = 8
        Public Const SunblindOutputIndexOffset As Integer = 30
        Public Const SunblindOutputResourceLimit As Integer = 8

#End Region

#Region " Methods "

        ''' <summary>
        ''' Private constructor, so the class is used only through its Shared methods.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Each definition is wrapped in its own Try, so a bad unit name or parse error only skips
        ''' that property. The new-resource and deserialization flags are taken from the model
        ''' resource and project at call time.
        ''' </summary>
        Public Shared Sub ConfigureProperties(ByVal resource As BacnetResourceViewModel, ByVal propertiesInfo As List(Of LightAndSunblindPropertyInfo))
            For Each propInfo As LightAndSunblindPropertyInfo In propertiesInfo
                Try
                    Dim prop As ObjectProperty = resource.Properties(propInfo.BoundProperty)
                    If prop IsNot Nothing Then
                        ConfigureSystemProperties(prop, propInfo, resource.ModelResource.IsNew, resource.ModelResource.Project.InDeserializationProcess)

                        If propInfo.Visible Then
                            ConfigureUserProperties(prop, propInfo, resource.ModelResource.ResourceManager.Project.MeasurementSystem)
                        End If
                    End If
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                End Try
            Next
        End Sub
        ''' <summary>
        ''' Unit handling applies only to generic properties that implement IPropertyWithUnits.
        ''' Units are unfrozen to allow the change and refrozen afterwards so the user cannot alter
        ''' them. Enum.Parse throws for an unknown unit name, which the caller logs.
        ''' </summary>
        Private Shared Sub ConfigureSystemProperties(ByVal prop As ObjectProperty, ByVal info As LightAndSunblindPropertyInfo, ByVal isNewResource As Boolean, ByVal isDeserializing As Boolean)
            Dim unitProp As IPropertyWithUnits = TryCast(prop, IPropertyWithUnits)
            If prop.GetType.IsGenericType AndAlso unitProp IsNot Nothing Then
                unitProp.FreezeUnits = False

                unitProp.SetBaseUnits(UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.BaseUnitId)))
                unitProp.Units = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.UnitId))

                unitProp.FreezeUnits = True
            End If

            ' Defaults are skipped while deserializing so loaded values are kept. They are applied
            ' when forced, when the property is hidden from the user, or when the resource is new.
            If Not isDeserializing AndAlso info.DefaultValue IsNot Nothing Then
                If info.ForceDefaultValue OrElse Not info.Visible OrElse isNewResource Then
                    Dim v As Double
                    Dim defaultAttribute As DefaultValueAttribute

                    ' Numeric text is parsed with invariant culture, so "2.5" becomes the Double
                    ' 2.5. Anything that does not parse is used as given.
                    If Double.TryParse(CObj(info.DefaultValue), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, v) Then
                        defaultAttribute = New DefaultValueAttribute(v)
                    Else
                        defaultAttribute = New DefaultValueAttribute(info.DefaultValue)
                    End If

                    prop.AddAttribute(defaultAttribute)

                    ' Resetting applies the new default attribute, and Save commits it to the
                    ' model immediately.
                    prop.ResetToDefault()
                    prop.Save()
                End If

            End If

        End Sub

        ''' <summary>
        ''' Only visible definitions reach here. A missing Tag falls back to the "General" category,
        ''' and BrowsableAttribute(True) shows the property.
        ''' </summary>
        Private Shared Sub ConfigureUserProperties(ByVal prop As ObjectProperty, ByVal info As LightAndSunblindPropertyInfo, ByVal projectMeasurementSystem As MeasurementSystem)

            prop.AddAttribute(New DisplayNameAttribute(info.Name), True)
            prop.AddAttribute(New CategoryAttribute(If(String.IsNullOrEmpty(info.Tag), "General", info.Tag)), True)
            prop.AddAttribute(New BrowsableAttribute(True), True)

            ' Double.MinValue and Double.MaxValue act as "no bound", and a range is added only
            ' when both bounds are set.
            If info.MinimumValue <> Double.MinValue AndAlso info.MaximumValue <> Double.MaxValue Then

                Dim minValue As Double = info.MinimumValue
                Dim maxValue As Double = info.MaximumValue

                ' When display and base units differ, the limits are converted between the unit
                ' group's SI or US base unit, chosen by the project's measurement system, and the
                ' property's base unit. If either unit cannot be resolved, the limits stay as
                ' given.
                If info.BaseUnitId <> info.UnitId Then

                    Dim baseUnit As Unit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.BaseUnitId))
                    Dim targetUnit As Unit

                    If projectMeasurementSystem = MeasurementSystem.Metric Then
                        targetUnit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.UnitId)).Group.BaseSiUnit
                    Else
                        targetUnit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.UnitId)).Group.BaseUsUnit
                    End If

                    If baseUnit IsNot Nothing AndAlso targetUnit IsNot Nothing Then
                        minValue = UnitsManager.ConvertValue(info.MinimumValue, targetUnit, baseUnit)
                        maxValue = UnitsManager.ConvertValue(info.MaximumValue, targetUnit, baseUnit)
                    End If
                End If

                prop.AddAttribute(New RangeAttribute(minValue, maxValue, False))
            End If

            ' The lambda captures info, so the list is rebuilt from EnumerationValues on each
            ' call, with each key as the stored value and its text as the label.
            If info.Type = LightAndSunblindPropertyType.Enum Then
                prop.AddAttribute(New CustomEnumProviderAttribute(
                                  Function(objProp As ObjectProperty) As List(Of PropertyEnumMember)
                                      Dim propEnum As New List(Of PropertyEnumMember)
                                      For Each kvp As KeyValuePair(Of Double, String) In info.EnumerationValues
                                          propEnum.Add(New PropertyEnumMember(kvp.Key, kvp.Value))
                                      Next
                                      Return propEnum
                                  End Function
                                  ), True)
            End If
        End Sub

#End Region


    End Class

End Namespace
