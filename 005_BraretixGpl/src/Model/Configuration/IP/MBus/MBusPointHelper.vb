' Connects MBusPointInfo descriptions to MBusPoint instances in an MBusDeviceResource's Points
' list. GetPointFromInfo reuses a point whose address and value fields match the info, or creates
' a new platform-specific instance without adding it. CopyInfoToPoint then transfers the fields,
' and AddPoint inserts the instance unless that same object is already listed. Property-support
' checks call a static IsPropertySupported by reflection and count any failure as supported.
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Network.Data.MBus
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.MBus

   Public NotInheritable Class MBusPointHelper

      Public Shared Function GetExistingPointFromInfo(ByVal resource As MBusDeviceResource,
                                                      ByVal pointInfo As MBusPointInfo) As MBusPoint
         ' Returns the first match in list order, or Nothing when no point matches.
         Return resource.Points.Value.ToList().FirstOrDefault(Function(p)
                                                                 ' An info Index of 0 acts as a wildcard and matches
                                                                 ' any point index.
                                                                 Dim indexMatch As Boolean = pointInfo.Index = 0 OrElse p.Index.Value = pointInfo.Index
                                                                 Dim functionFieldMatch As Boolean = p.FunctionField.Value = pointInfo.FunctionField
                                                                 Dim tariffMatch As Boolean = p.Tariff.Value = pointInfo.Tariff
                                                                 Dim storageNumberMatch As Boolean = p.StorageNumber.Value = pointInfo.StorageNumber
                                                                 Dim deviceSubunitMatch As Boolean = p.DeviceSubunit.Value = pointInfo.DeviceSubunit
                                                                 ' In standard mode points match on Unit. In raw mode
                                                                 ' they match on the VIF byte plus VIFE text,
                                                                 ' compared case-insensitively with Nothing treated
                                                                 ' as empty, so "0a" matches "0A".
                                                                 Dim pointVifMatch As Boolean = If(pointInfo.IsStandardVifSelected, p.Unit.Value = pointInfo.Unit, p.Vif.Value = pointInfo.VIF AndAlso String.Equals(If(p.Vife.Value, String.Empty), If(pointInfo.VIFE, String.Empty), StringComparison.CurrentCultureIgnoreCase))
                                                                 ' AdditionalInfo is compared only when the
                                                                 ' standard VIF is selected.
                                                                 Dim pointAdditionalInfoMatch As Boolean = Not pointInfo.IsStandardVifSelected OrElse p.AdditionalInfo.Value = pointInfo.AdditionalInfo

                                                                 Return indexMatch AndAlso
                                                                        functionFieldMatch AndAlso
                                                                        tariffMatch AndAlso
                                                                        storageNumberMatch AndAlso
                                                                        deviceSubunitMatch AndAlso
                                                                        pointVifMatch AndAlso
                                                                        pointAdditionalInfoMatch
                                                              End Function)
      End Function

      Public Shared Sub CopyInfoToPoint(ByVal pointInfo As MBusPointInfo, ByVal point As MBusPoint)
         point.Index.Value = pointInfo.Index
         point.FunctionField.Value = pointInfo.FunctionField
         point.Tariff.Value = pointInfo.Tariff
         point.StorageNumber.Value = pointInfo.StorageNumber
         point.DeviceSubunit.Value = pointInfo.DeviceSubunit
         ' Vif is set before Unit, so if change handlers fire, the operational flags are already
         ' updated when OnUnitChanged reads Unit's flag.
         point.Vif.Value = pointInfo.VIF
         If pointInfo.IsStandardVifSelected Then
            point.Unit.Value = pointInfo.Unit
            point.AdditionalInfo.Value = pointInfo.AdditionalInfo
         Else
            point.Vife.Value = pointInfo.VIFE
            point.Unit.ResetToDefault()
            point.AdditionalInfo.ResetToDefault()
         End If

         ' VifeUnit and Multiplier are copied only when the info's type reports them as supported.
         If IsPointInfoPropertySupported(pointInfo, NameOf(point.VifeUnit)) Then
            point.VifeUnit.Value = pointInfo.VifeUnit
         End If
         If IsPointInfoPropertySupported(pointInfo, NameOf(point.Multiplier)) Then
            point.Multiplier.Value = pointInfo.Multiplier
         End If
      End Sub

      ''' <summary>
      ''' Compares by reference, so a different instance with identical fields is still added.
      ''' </summary>
      Public Shared Sub AddPoint(ByVal resource As MBusDeviceResource, ByVal point As MBusPoint)
         If Not IsPointExists(resource, point) Then
            resource.Points.Value.Add(point)
         End If
      End Sub

      Public Shared Function IsPointExists(ByVal resource As MBusDeviceResource, ByVal point As MBusPoint) As Boolean
         Return resource.Points.Value.Any(Function(p) p Is point)
      End Function

      Public Shared Function GetPointFromInfo(ByVal resource As MBusDeviceResource, ByVal pointInfo As MBusPointInfo) As MBusPoint
         Dim point As MBusPoint = GetExistingPointFromInfo(resource, pointInfo)

         If point Is Nothing Then
            ' The new instance is not added to resource.Points here; the caller adds it with
            ' AddPoint.
            Return Platform.CreateSurrogateInstance(Of MBusPoint)(resource.DevicePlatform)
         Else
            Return point
         End If
      End Function

      ''' <summary>
      ''' Calls the runtime type's static IsPropertySupported. If no such method is found or the
      ''' call throws, the property counts as supported.
      ''' </summary>
      Public Shared Function IsPointPropertySupported(ByVal point As MBusPoint, ByVal propertyName As String) As Boolean
         Try
            Return CBool(point.GetType().GetMethod("IsPropertySupported").Invoke(Nothing, {propertyName}))
         Catch ex As Exception
            Return True
         End Try
      End Function

      ''' <summary>
      ''' Same pattern as IsPointPropertySupported, applied to the info object's type.
      ''' </summary>
      Private Shared Function IsPointInfoPropertySupported(ByVal pointInfo As MBusPointInfo,
                                                           ByVal propertyName As String) As Boolean
         Dim result As Boolean
         Try
            result = CBool(pointInfo.GetType().GetMethod("IsPropertySupported").Invoke(Nothing, {propertyName}))
         Catch ex As Exception
            result = True
         End Try

         Return result
      End Function

   End Class

End Namespace
