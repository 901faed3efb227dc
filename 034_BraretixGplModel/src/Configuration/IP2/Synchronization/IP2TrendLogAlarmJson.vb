' Extends the general alarm JSON handling to trend-log alarms. The provider inherits all IP2 alarm
' attributes, then hides the time-delay and alarm-inhibit properties and names the notification
' threshold. The reader only adds the type check and typed access, so parsing is done by
' IP2AlarmJsonReader with these attributes applied.
Option Strict On
Option Infer Off

Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json

Namespace Configuration.IP2.Synchronization
#Region "IP2TrendLogAlarmJson"

Public Class IP2TrendLogAlarmJsonAttributeProvider
	Inherits IP2AlarmJsonAttributeProvider

#Region "Methods"

	Public Overrides Function CanProvide(objectType As Type) As Boolean
		Return GetType(BacnetIPTrendLogAlarm).IsAssignableFrom(objectType)
	End Function

	Public Overrides Sub GetPropertiesAttributes(container As Braretix.Shared.Properties.IObjectPropertyContainer, propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
		' The inherited alarm attributes are added before the trend-log entries below.
		MyBase.GetPropertiesAttributes(container, propertyAttributes)

		Dim trendLogAlarm As BacnetIPTrendLogAlarm
		trendLogAlarm = TryCast(container, BacnetIPTrendLogAlarm)

		If Not trendLogAlarm Is Nothing Then
			' These three properties are hidden for trend-log alarms, even if the base alarm
			' provider exposes them.
			propertyAttributes.AddAttribute(trendLogAlarm.TimeDelay, New JsonVisibleAttribute(visible:=False))
			propertyAttributes.AddAttribute(trendLogAlarm.TimeDelayNormal, New JsonVisibleAttribute(visible:=False))
			propertyAttributes.AddAttribute(trendLogAlarm.AlarmInhibitBinaryValue, New JsonVisibleAttribute(visible:=False))

			' NotificationThreshold gets its own JSON name, "notification-threshold".
			propertyAttributes.AddAttribute(trendLogAlarm.NotificationThreshold, New JsonPropertyNameAttribute("notification-threshold"))
		End If
	End Sub

#End Region 'Methods

End Class 'IP2TrendLogAlarmJsonAttributeProvider


''' <summary>
''' Reads trend-log alarms with IP2AlarmJsonReader's logic, using this provider's attributes.
''' </summary>
<ObjectAttributeProviderAttribute(GetType(IP2TrendLogAlarmJsonAttributeProvider))>
Public Class IP2TrendLogAlarmJsonReader
	Inherits IP2AlarmJsonReader

#Region "Properties"

	Public Overloads Property ObjectToRead() As BacnetIPTrendLogAlarm
		Get
			Return DirectCast(MyBase.ObjectToRead, BacnetIPTrendLogAlarm)
		End Get
		Set(value As BacnetIPTrendLogAlarm)
			MyBase.ObjectToRead = value
		End Set
	End Property

#End Region 'Properties

#Region "Methods"

	Public Overrides Function CanRead(objectType As Type) As Boolean
		Return GetType(BacnetIPTrendLogAlarm).IsAssignableFrom(objectType)
	End Function

#End Region 'Methods


End Class  'IP2TrendLogAlarmJson


#End Region 'IP2TrendLogAlarmJson
End Namespace
