' Applies the input-property settings of a wireless device profile to a resource's properties, one
' bound property at a time. For each entry it resolves the property on the resource by its query
' path, may write the profile default into it, and, for unit-bearing properties, sets base units
' and auto-conversion from the project measurement system. A failure on one entry never stops the
' others.
Imports Braretix.Gpl.Info.GplInfo
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Utility
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.EventLogger
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Compilation
Imports Braretix.Shared.Compilation.Css
Imports Braretix.Shared.Eventing
Imports Braretix.Shared.References
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools


Namespace Configuration.ShortStack

  Public NotInheritable Class ShortStackWirelessModuleProfileHelper
    Public Sub New()
    End Sub

    Public Shared Sub ConfigureResourceProperties(ByVal resource As ShortStackResource, ByVal wirelessProperties As List(Of EnOceanDeviceInputPropertyInfo), ByVal isNewResource As Boolean)
      For Each deviceInputPropertyInfo In wirelessProperties
        Try
          ' The profile entry names the target property by a query path on the resource; if
          ' resolving or configuring it throws, the loop moves on to the next entry.
          Dim prop As Object = ObjectTools.GetObjectFromQuery(resource, deviceInputPropertyInfo.BoundProperty, False)

          If deviceInputPropertyInfo.DefaultValue IsNot Nothing Then
            ' Defaults overwrite only hidden properties or properties of a new resource, so values
            ' a user set on visible properties survive later reconfiguration.
            If (Not deviceInputPropertyInfo.IsVisibleToUser) OrElse isNewResource Then
              If TypeOf prop Is ScalarWithUnitsProperty AndAlso
                DirectCast(prop, ScalarWithUnitsProperty).Units IsNot Nothing Then
                ' The default is parsed with invariant culture and converted from the profile's
                ' unit into the property's current unit, e.g. a default of "1.5" in one unit
                ' becomes the equivalent value in whatever unit the property currently holds.
                Dim convertedValue As Double = Convert.ToDouble(deviceInputPropertyInfo.DefaultValue, Global.System.Globalization.CultureInfo.InvariantCulture)
                DirectCast(prop, ResourceProperty).Value = UnitsManager.ConvertValue(convertedValue, CType(deviceInputPropertyInfo.UnitId, EngineeringUnits), DirectCast(prop, ScalarWithUnitsProperty).Units.Id)
              Else
                DirectCast(prop, ResourceProperty).Value = deviceInputPropertyInfo.DefaultValue
              End If
            End If
          End If

          If TypeOf prop Is ScalarWithUnitsProperty Then
            Dim baseUnit As Unit

            ' The base unit is taken from the unit group of the profile's unit, not from the
            ' property's current unit: SI base under a metric project, US base otherwise.
            If resource.ResourceManager.Project.MeasurementSystem = MeasurementSystem.Metric Then
              baseUnit = UnitsManager.GetUnit(
                                               [Enum].Parse(
                                                             GetType(EngineeringUnits),
                                                             CStr(deviceInputPropertyInfo.UnitId))
                                             ).Group.BaseSiUnit
            Else
              baseUnit = UnitsManager.GetUnit(
                                               [Enum].Parse(
                                                             GetType(EngineeringUnits),
                                                             CStr(deviceInputPropertyInfo.UnitId))
                                             ).Group.BaseUsUnit
            End If
            DirectCast(prop, ScalarWithUnitsProperty).SetBaseUnits(baseUnit)
            DirectCast(prop, ScalarWithUnitsProperty).AutoConvert = deviceInputPropertyInfo.IsSyncWithProjectUnit
          End If

        Catch ex As InvalidOperationException
          'Fail silently when resource property cannot be configured

        Catch ex As Exception
          ' Any other exception is logged and the next profile entry is still processed.
          ErrorManager.LogError(ex)
        End Try
      Next
    End Sub

  End Class

End Namespace
