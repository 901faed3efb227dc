' Copies alarm settings between IP resources and BACnet resources, in either direction.
' ConvertResourceAlarm picks the direction from the runtime types of the two resources and calls a
' resource-level routine. That routine checks that the needed properties exist, hands the
' field-by-field mapping to an alarm-level converter, copies the enable flag and then saves the
' target. Multi-state alarm state numbers (1-based lists) are packed into 32-bit masks held in the
' BACnet LowLimit and HighLimit, and unpacked again on the way back. On the way to BACnet, those
' masks are also turned into state-name text.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Collections

Namespace Compatibility.IP
	Friend Class BacnetIPResourceAlarmConversionHelper
		Public Shared Sub ConvertResourceAlarm(ByVal fromResource As AdvancedConfigurableResource, ByVal toResource As AdvancedConfigurableResource)
			' Only the first matching pair is taken. Any other combination throws, including IP to
			' IP and BACnet to BACnet.
			Select Case True
				Case TypeOf fromResource Is IPResource AndAlso TypeOf toResource Is BacnetResource
					ConvertResourceAlarmToBacnet(TryCast(fromResource, IPResource), TryCast(toResource, BacnetResource))
				Case TypeOf fromResource Is BacnetResource AndAlso TypeOf toResource Is IPResource
					ConvertResourceAlarmFromBacnet(TryCast(fromResource, BacnetResource), TryCast(toResource, IPResource))
				Case Else
					Throw New Exception(String.Format("Unsupported resource copy from {0} to {1}", fromResource.GetType().FullName, toResource.[GetType]().FullName))
			End Select
		End Sub

		Private Shared Sub ConvertResourceAlarmToBacnet(ByVal fromResource As IPResource, ByVal toResource As BacnetResource)
			' If the target project's platform lacks the "Alarms" requirement, nothing is copied
			' or saved.
			If toResource.Project.DevicePlatform.SupportsRequirement("Alarms") Then
				' The source must hold a non-null alarm and the target must have a parameters
				' property; otherwise the target is left untouched and unsaved.
				If fromResource.Properties.Contains("Alarm") AndAlso fromResource.Properties("Alarm").Value IsNot Nothing AndAlso toResource.Properties.Contains("AlarmParameters") Then
					ConvertAlarmToBacnet(TryCast(fromResource.Properties("Alarm").Value, BacnetIPAlarm), TryCast(toResource.Properties("AlarmParameters"), BacnetAlarmParametersProperty))
					If toResource.Properties.Contains("AlarmEnable") Then
						toResource.Properties("AlarmEnable").Value = (TryCast(fromResource.Properties("Alarm").Value, BacnetIPAlarm)).Enabled.Value
					End If
					' This runs after ConvertAlarmToBacnet, so LowLimit and HighLimit already hold
					' the packed fault and alarm masks being named here. The target is cast to
					' IEnumerationResource, so it must implement it.
					If TypeOf fromResource.Properties("Alarm").Value Is BacnetIPMultiStateAlarm AndAlso toResource.Properties.Contains("FaultValueNames") AndAlso toResource.Properties.Contains("AlarmValueNames") Then
						toResource.Properties("FaultValueNames").Value = FormatBacnetEnumStateNames(CType(toResource, IEnumerationResource).Enumeration, Convert.ToUInt32((TryCast(toResource.Properties("AlarmParameters"), BacnetAlarmParametersProperty)).LowLimit.Value))
						toResource.Properties("AlarmValueNames").Value = FormatBacnetEnumStateNames(CType(toResource, IEnumerationResource).Enumeration, Convert.ToUInt32((TryCast(toResource.Properties("AlarmParameters"), BacnetAlarmParametersProperty)).HighLimit.Value))
					End If
					' The save happens once, after every target property has been set.
					toResource.Save()
				End If
			End If
		End Sub

		Public Shared Sub ConvertAlarmToBacnet(ByVal fromAlarm As BacnetIPAlarm, ByVal toAlarm As BacnetAlarmParametersProperty)
			' TimeDelay is cast to ScalarProperty so a Double can be assigned.
			CType(toAlarm.TimeDelay, ScalarProperty).Value = CDbl(fromAlarm.TimeDelay.Value)
			toAlarm.NotifyType.Value = fromAlarm.NotifyType.Value
			' Event bits 1, 2 and 3 carry ToNormal, ToFault and ToOffNormal. True is written as -1
			' and false as 0; the reverse direction treats any nonzero bit as true.
			toAlarm.EventEnable.Bits(1).Value = -1*(If(fromAlarm.EventEnable.Value.ToNormal.Value, 1, 0))
			toAlarm.EventEnable.Bits(2).Value = -1*(If(fromAlarm.EventEnable.Value.ToFault.Value, 1, 0))
			toAlarm.EventEnable.Bits(3).Value = -1*(If(fromAlarm.EventEnable.Value.ToOffNormal.Value, 1, 0))
			' BACnet instances are one higher than IP notification classes, so IP class 0 becomes
			' instance 1. ConvertAlarmFromBacnet subtracts the one again.
			toAlarm.NotificationClassInstance.Value = fromAlarm.NotificationClass.Value + 1

			' Only one alarm subtype is mapped. Other subtypes get just the common fields set
			' above.
			Select Case True
				Case TypeOf fromAlarm Is BacnetIPAnalogAlarm
					toAlarm.LimitEnable.Bits(1).Value = -1*(If(CType(fromAlarm, BacnetIPAnalogAlarm).LimitEnable.Value.HighLimit.Value, 1, 0))
					toAlarm.LimitEnable.Bits(2).Value = -1*(If(CType(fromAlarm, BacnetIPAnalogAlarm).LimitEnable.Value.LowLimit.Value, 1, 0))
					toAlarm.HighLimit.Value = CDbl(CType(fromAlarm, BacnetIPAnalogAlarm).HighLimit.Value)
					toAlarm.LowLimit.Value = CDbl(CType(fromAlarm, BacnetIPAnalogAlarm).LowLimit.Value)
					toAlarm.DeadBand.Value = CDbl(CType(fromAlarm, BacnetIPAnalogAlarm).DeadBand.Value)

				Case TypeOf fromAlarm Is BacnetIPBInaryAlarm
					' A binary alarm keeps its alarm value in HighLimit as 1 or 0.
					toAlarm.HighLimit.Value = If((CType(fromAlarm, BacnetIPBInaryAlarm)).AlarmValue.Value, 1, 0)

				Case TypeOf fromAlarm Is BacnetIPMultiStateAlarm
					Dim faultFlags As UInteger = 0
					Dim alarmFlags As UInteger = 0
					' State n sets bit n-1, so fault states {1,3} give mask 1+4=5. States outside
					' 1 to 32 are dropped.
					For i = 0 To 31
						Dim flag As UInteger = 1UI << i
						If (TryCast(fromAlarm, BacnetIPMultiStateAlarm)).FaultStates.Value.Contains(i+1) Then
							faultFlags = faultFlags Or flag
						End If
						If (TryCast(fromAlarm, BacnetIPMultiStateAlarm)).AlarmStates.Value.Contains(i+1) Then
							alarmFlags = alarmFlags Or flag
						End If
					Next

					toAlarm.LowLimit.Value = CDbl(faultFlags)
					toAlarm.HighLimit.Value = CDbl(alarmFlags)
			End Select
		End Sub

		Private Shared Sub ConvertResourceAlarmFromBacnet(ByVal fromResource As BacnetResource, ByVal toResource As IPResource)
			If fromResource.Properties.Contains("AlarmParameters") AndAlso toResource.Properties.Contains("Alarm") AndAlso toResource.Properties("Alarm").Value IsNot Nothing Then
				ConvertAlarmFromBacnet(TryCast(fromResource.Properties("AlarmParameters"), BacnetAlarmParametersProperty), CType(toResource.Properties("Alarm").Value, BacnetIPAlarm))
				If fromResource.Properties.Contains("AlarmEnable") Then
					CType(toResource.Properties("Alarm").Value, BacnetIPAlarm).Enabled.Value = CBool(fromResource.Properties("AlarmEnable").Value)
				End If
				toResource.Save()
			End If
		End Sub

		Private Shared Sub ConvertAlarmFromBacnet(ByVal fromAlarm As BacnetAlarmParametersProperty, ByVal toAlarm As BacnetIPAlarm)
			' BACnet has a single time delay, so it feeds both TimeDelay and TimeDelayNormal.
			toAlarm.TimeDelay.Value = CSng(CType(fromAlarm.TimeDelay, ScalarProperty).Value)
			toAlarm.TimeDelayNormal.Value = CSng(CType(fromAlarm.TimeDelay, ScalarProperty).Value)
			toAlarm.NotifyType.Value = fromAlarm.NotifyType.Value
			toAlarm.EventEnable.Value.ToNormal.Value = fromAlarm.EventEnable.Bits(1).Value <> 0
			toAlarm.EventEnable.Value.ToFault.Value = fromAlarm.EventEnable.Bits(2).Value <> 0
			toAlarm.EventEnable.Value.ToOffNormal.Value = fromAlarm.EventEnable.Bits(3).Value <> 0
			' The BACnet instance minus one gives the IP notification class, undoing the offset
			' added in ConvertAlarmToBacnet.
			toAlarm.NotificationClass.FastSetValue(fromAlarm.NotificationClassInstance.Value - 1)

			Select Case True
				Case TypeOf toAlarm Is BacnetIPAnalogAlarm
					CType(toAlarm, BacnetIPAnalogAlarm).LimitEnable.Value.HighLimit.Value = fromAlarm.LimitEnable.Bits(1).Value <> 0
					CType(toAlarm, BacnetIPAnalogAlarm).LimitEnable.Value.LowLimit.Value = fromAlarm.LimitEnable.Bits(2).Value <> 0
					CType(toAlarm, BacnetIPAnalogAlarm).HighLimit.Value = CSng(fromAlarm.HighLimit.Value)
					CType(toAlarm, BacnetIPAnalogAlarm).LowLimit.Value = CSng(fromAlarm.LowLimit.Value)
					CType(toAlarm, BacnetIPAnalogAlarm).DeadBand.Value = CSng(fromAlarm.DeadBand.Value)

				Case TypeOf toAlarm Is BacnetIPBInaryAlarm
					' Any nonzero HighLimit counts as the alarm value true.
					CType(toAlarm, BacnetIPBInaryAlarm).AlarmValue.Value = fromAlarm.HighLimit.Value <> 0

				Case TypeOf toAlarm Is BacnetIPMultiStateAlarm
					' Convert.ToUInt32 rounds the Double limit and throws OverflowException for
					' negative values or values above the UInt32 range.
					Dim faultFlags As UInteger = Convert.ToUInt32(fromAlarm.LowLimit.Value)
					Dim alarmFlags As UInteger = Convert.ToUInt32(fromAlarm.HighLimit.Value)
					Dim faultFlagList = New PowerList(Of Int32)()
					Dim alarmFlagList = New PowerList(Of Int32)()
					' This is the inverse of the packing: mask 5 yields state list {1,3}.
					For i = 0 To 31
						Dim flag As UInteger = 1UI << i
						If (faultFlags And flag) = flag Then
							faultFlagList.Add(CInt((i + 1)))
						End If
						If (alarmFlags And flag) = flag Then
							alarmFlagList.Add(CInt((i + 1)))
						End If
					Next
					' New lists replace the previous state lists completely rather than merging
					' with them.
					CType(toAlarm, BacnetIPMultiStateAlarm).FaultStates.Value = faultFlagList
					CType(toAlarm, BacnetIPMultiStateAlarm).AlarmStates.Value = alarmFlagList
			End Select
		End Sub

		''' <summary>
		''' Bit i selects Members(i), so state n maps to the n-th member. Only the first 32 members,
		''' or fewer if there are fewer, are checked. For example, mask 5 with members A, B, C gives
		''' "A;C".
		''' </summary>
		Private Shared Function FormatBacnetEnumStateNames(ByVal enumeration As CustomEnumerations.Enumeration, ByVal stateFlags As UInteger) As String
			Dim formattedStateNames As String = String.Empty
			If enumeration IsNot Nothing Then
				For i = 0 To Math.Min(enumeration.Members.Count, 32) - 1
					Dim flag As UInteger = 1UI << i
					If (stateFlags And flag) = flag Then
						If Not String.IsNullOrEmpty(formattedStateNames) Then
							formattedStateNames += ";"
						End If
						formattedStateNames += enumeration.Members(i).TextValue
					End If
				Next
			End If

			' A null enumeration, a zero mask or a mask with no bit inside the member range all
			' give "No values".
			Return If(String.IsNullOrEmpty(formattedStateNames), "No values", formattedStateNames)
		End Function
	End Class
End Namespace
