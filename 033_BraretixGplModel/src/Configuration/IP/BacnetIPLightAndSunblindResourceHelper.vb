' Applies catalogue property descriptions to an IP resource's properties and answers whether a
' catalogue module has a DALI light output. ConfigureProperties hands each description to
' ConfigureProperty, which logs and skips any that throws. ConfigureProperty makes the property
' browsable and strips old range and enumeration attributes. It then sets units, default value and
' display attributes, and adds range and enumeration attributes only for visible descriptions.
' Unit ids in a description are EngineeringUnits names or values parsed with Enum.Parse and
' resolved through UnitsManager.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace Configuration.IP
  Public Class BacnetIPLightAndSunblindResourceHelper
    Public Const BaseIndexOffset As Integer = 8000
    Public Const ModuleIndexOffset As Integer = 100
    Public Const ModuleInputIndexOffset As Integer = 10
    Public Const ModuleInputResourceLimit As Integer = 16
    Public Const LightOutputIndexOffset As Integer = 20
    Public Const LightOutputResourceLimit As Integer = 16
    Public Const SunblindOutputIndexOffset As Integer = 30
    Public Const SunblindOutputResourceLimit As Integer = 16

    ''' <summary>
    ''' The constructor is private, so the class only offers shared members and constants.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when the catalogue module with this identifier has a light output of the DALI type, the
    ''' one whose control gears are addressed one by one. An unknown identifier gives False.
    ''' </summary>
    Public Shared Function IsAddressableLightOutputType(moduleIdentifier As Integer) As Boolean
      Dim moduleInfo As LightAndSunblindModuleInfo = LightAndSunblindModuleManager.GetLightAndSunblindModule(moduleIdentifier)
      If moduleInfo Is Nothing Then
        Return False
      End If

      ' The lambda writes this variable through TryParse just before each comparison, so every
      ' check reads a freshly parsed value.
      Dim outputType As Integer
      ' True as soon as any light output has an "OutputType" property, matched ignoring case,
      ' whose default parses as an integer equal to LightDALI. A non-numeric default simply fails
      ' TryParse and counts as no match.
      Return moduleInfo.LightOutputs.Any(Function(o) o.LightOutputProperties.Any(Function(p) String.Equals(p.BoundProperty, "OutputType", StringComparison.InvariantCultureIgnoreCase) AndAlso
                                                                                      Integer.TryParse(CStr(p.DefaultValue), outputType) AndAlso
                                                                                      outputType = LightAndSunblindOutputType.LightDALI))
    End Function

    Public Shared Sub ConfigureProperties(resource As IPResource, propertiesInfo As List(Of LightAndSunblindPropertyInfo))
      For Each propertyInfo In propertiesInfo
        ' Each description gets its own Try, so one bad description, such as an unparsable unit
        ' id, is logged and the remaining properties are still configured.
        Try
          ConfigureProperty(resource, propertyInfo)
        Catch ex As Exception
          ErrorManager.LogError(ex)
        End Try
      Next
    End Sub

    Public Shared Sub ConfigureProperty(resource As IPResource, info As LightAndSunblindPropertyInfo)
      Dim prop = resource.Properties(info.BoundProperty)
      ' Descriptions that name a property the resource does not have are skipped without error.
      If prop Is Nothing Then
        Return
      End If

      prop.AddAttribute(New BrowsableAttribute(True))

      ' Old range and enumeration attributes are removed first. Reconfiguring therefore never
      ' keeps stale limits or choices, and a description that is now hidden loses them.
      ResetPropertyRange(resource, prop)
      ResetPropertyEnumeration(resource, prop)

      ConfigurePropertyUnits(resource, prop, info)
      ConfigurePropertyDefaultValue(resource, prop, info)
      ConfigurePropertyDisplay(resource, prop, info)

      If info.Visible Then
        ConfigurePropertyRange(resource, prop, info)
        ConfigurePropertyEnumeration(resource, prop, info)
      End If
    End Sub

    Private Shared Sub ConfigurePropertyUnits(resource As IPResource, prop As ObjectProperty, info As LightAndSunblindPropertyInfo)
      ' Only PropertyWithUnits(Of T) instances have units. Reflection is used because T is not
      ' known here.
      If Not prop.GetType.IsGenericType OrElse prop.GetType.GetGenericTypeDefinition IsNot GetType(PropertyWithUnits(Of )) Then
        Return
      End If

      Const setFreezeUnitsPropertyName = "FreezeUnits"

      ' Units can only be changed while FreezeUnits is False, and it is set back to True
      ' afterwards.
      Dim freezeUnitsProperty = prop.GetType.GetProperty(setFreezeUnitsPropertyName, BindingFlags.Instance Or BindingFlags.Public)
      freezeUnitsProperty.SetValue(prop, False)

      ' The Finally block sets FreezeUnits back to True even when Enum.Parse fails on a bad id.
      ' The exception then reaches the Catch in ConfigureProperties.
      Try
        prop.GetType.GetMethod("SetBaseUnits", BindingFlags.Instance Or BindingFlags.Public).Invoke(prop, {UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.BaseUnitId))})
        prop.GetType.GetProperty("Units", BindingFlags.Instance Or BindingFlags.Public).SetValue(prop, UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.UnitId)))
      Finally
        freezeUnitsProperty.SetValue(prop, True)
      End Try
    End Sub

    Private Shared Sub ConfigurePropertyDefaultValue(resource As IPResource, prop As ObjectProperty, info As LightAndSunblindPropertyInfo)
      ' The default is applied only outside deserialization, when one exists, and when forced,
      ' hidden, or on a new resource. For example, a visible, unforced property on an existing
      ' resource keeps its current value.
      If resource.Project.InDeserializationProcess OrElse info.DefaultValue Is Nothing OrElse
        Not info.ForceDefaultValue AndAlso info.Visible AndAlso Not resource.IsNew Then
        Return
      End If

      Dim defaultValueAttribute As DefaultValueAttribute

      Dim doubleValue As Double
      ' Numeric text becomes a Double default, parsed with invariant culture so "2.5" always reads
      ' as 2.5. Any other value is used as it is.
      If Double.TryParse(CStr(info.DefaultValue), NumberStyles.Any, CultureInfo.InvariantCulture, doubleValue) Then
        defaultValueAttribute = New DefaultValueAttribute(doubleValue)
      Else
        defaultValueAttribute = New DefaultValueAttribute(info.DefaultValue)
      End If

      prop.AddAttribute(defaultValueAttribute)
      ' The property is reset to the new default and then saved, so the value is stored rather
      ' than only the attribute.
      prop.ResetToDefault()
      prop.Save()
    End Sub

    Private Shared Sub ConfigurePropertyDisplay(resource As IPResource, prop As ObjectProperty, info As LightAndSunblindPropertyInfo)
      prop.AddAttribute(New DisplayNameAttribute(info.Name))
      ' An empty or missing tag places the property in the "General" category.
      prop.AddAttribute(New CategoryAttribute(If(String.IsNullOrEmpty(info.Tag), "General", info.Tag)))
      prop.AddAttribute(New OperationalAttribute(info.Visible))
    End Sub

    Private Shared Sub ConfigurePropertyRange(resource As IPResource, prop As ObjectProperty, info As LightAndSunblindPropertyInfo)
      ' Double.MinValue or Double.MaxValue marks an open side. If either side is open, no range
      ' attribute is added at all.
      If info.MinimumValue = Double.MinValue OrElse info.MaximumValue = Double.MaxValue Then
        Return
      End If

      Dim maxValue = info.MaximumValue
      Dim minValue = info.MinimumValue

      ' When the display unit differs from the base unit, both limits are converted from the
      ' display unit group's SI or US base unit into the base unit. The SI or US choice follows
      ' the project's measurement system. If either unit lookup gives Nothing, the raw limits are
      ' kept.
      If info.BaseUnitId <> info.UnitId Then
        Dim unit As Unit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.BaseUnitId))
        Dim systemBaseUnit As Unit
        If resource.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
          systemBaseUnit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.UnitId)).Group.BaseSiUnit
        Else
          systemBaseUnit = UnitsManager.GetUnit([Enum].Parse(GetType(EngineeringUnits), info.UnitId)).Group.BaseUsUnit
        End If
        If unit IsNot Nothing AndAlso systemBaseUnit IsNot Nothing Then
          minValue = UnitsManager.ConvertValue(info.MinimumValue, systemBaseUnit, unit)
          maxValue = UnitsManager.ConvertValue(info.MaximumValue, systemBaseUnit, unit)
        End If
      End If

      prop.AddAttribute(New RangeAttribute(minValue, maxValue, False))
    End Sub

    Private Shared Sub ConfigurePropertyEnumeration(resource As IPResource, prop As ObjectProperty, info As LightAndSunblindPropertyInfo)
      If info.Type <> LightAndSunblindPropertyType.Enum Then
        Return
      End If

      ' The provider captures info and builds a new member list from its EnumerationValues on
      ' every call, one member per key and value pair.
      prop.AddAttribute(New CustomEnumProviderAttribute(Function(objProp As ObjectProperty) As List(Of PropertyEnumMember)
                                                          Dim members As New List(Of PropertyEnumMember)()
                                                          For Each enumMember In info.EnumerationValues
                                                            members.Add(New PropertyEnumMember(enumMember.Key, enumMember.Value))
                                                          Next
                                                          Return members
                                                        End Function, True))
    End Sub

    Private Shared Sub ResetPropertyRange(resource As IPResource, prop As ObjectProperty)
      prop.RemoveAttribute(Of RangeAttribute)()
    End Sub

    Private Shared Sub ResetPropertyEnumeration(resource As IPResource, prop As ObjectProperty)
      prop.RemoveAttribute(Of CustomEnumProviderAttribute)()
    End Sub
  End Class
End Namespace
