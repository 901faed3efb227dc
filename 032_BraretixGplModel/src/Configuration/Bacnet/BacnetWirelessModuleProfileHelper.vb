' Applies a wireless device profile's input property settings to a BACnet resource. Each profile
' entry names a target property by a query path on the resource. The code may write the entry's
' default value, converting between units when the target carries units. It then sets the target's
' base units from the project's measurement system and sets whether the target follows project
' units.
Option Strict On
Option Explicit On
Option Infer On

Imports Braretix.Gpl.Model.Basic
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks.Bacnet
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime

Namespace Configuration.Bacnet
    Public Class BacnetWirelessModuleProfileHelper


#Region "Method"

        ''' <summary>
        ''' Configures the resource.
        ''' </summary>
        ''' <param name="resource">The resource to configure.</param>
        ''' <param name="wirelessProperties">The wireless information.</param>
        ''' <param name="isNewResource">True for a new resource.</param>
        Public Shared Sub ConfigureResourceProperties(ByVal resource As BacnetResource, ByVal wirelessProperties As List(Of EnOceanDeviceInputPropertyInfo), ByVal isNewResource As Boolean)
            ' Each entry runs inside its own Try, so a failure is logged and the remaining entries
            ' are still processed.
            For Each si As EnOceanDeviceInputPropertyInfo In wirelessProperties
                Try
                    Dim prop As Object = ObjectTools.GetObjectFromQuery(resource, si.BoundProperty, False)
                    If si.DefaultValue IsNot Nothing Then
                        ' Defaults overwrite hidden properties, or any property on a new resource;
                        ' values that a user can see on an existing resource are kept.
                        If Not si.IsVisibleToUser OrElse isNewResource Then
                            If TypeOf prop Is ScalarWithUnitsProperty _
                                    AndAlso DirectCast(prop, ScalarWithUnitsProperty).Units IsNot Nothing Then
                                ' The default is parsed with invariant culture, so "1.5" reads the
                                ' same under every locale, and is then converted from the
                                ' profile's unit into the property's current unit.
                                Dim defaultValue As Double = Convert.ToDouble(si.DefaultValue, System.Globalization.CultureInfo.InvariantCulture)
                                DirectCast(prop, ResourceProperty).Value = UnitsManager.ConvertValue(defaultValue, CType(si.UnitId, EngineeringUnits), DirectCast(prop, ScalarWithUnitsProperty).Units.Id)
                            Else
                                ' Without units, the default is assigned as given.
                                DirectCast(prop, ResourceProperty).Value = si.DefaultValue
                            End If
                        End If
                    End If

                    If TypeOf prop Is ScalarWithUnitsProperty Then
                        ' UnitId is turned into text and parsed back as EngineeringUnits. The base
                        ' unit is the SI base of that unit's group, replaced by the group's US
                        ' base when the project uses US units.
                        Dim baseUnits = UnitsManager.GetUnit(DirectCast([Enum].Parse(GetType(EngineeringUnits), CStr(si.UnitId)), EngineeringUnits)).Group.BaseSiUnit
                        If resource.ResourceManager.Project.MeasurementSystem = Braretix.Network.Data.MeasurementSystem.Us Then
                            baseUnits = UnitsManager.GetUnit(DirectCast([Enum].Parse(GetType(EngineeringUnits), CStr(si.UnitId)), EngineeringUnits)).Group.BaseUsUnit
                        End If

                        DirectCast(prop, ScalarWithUnitsProperty).SetBaseUnits(baseUnits)
                        ' AutoConvert follows the profile's IsSyncWithProjectUnit flag.
                        DirectCast(prop, ScalarWithUnitsProperty).AutoConvert = si.IsSyncWithProjectUnit
                    End If
                Catch ex As Exception
                    ErrorManager.LogError(ex)
                End Try
            Next
        End Sub

#End Region

    End Class
End Namespace
