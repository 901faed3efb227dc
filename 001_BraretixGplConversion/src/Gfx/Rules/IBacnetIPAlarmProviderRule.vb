' A resource value rule for items that implement IBacnetIPAlarmProvider and whose alarm property
' holds a BacnetIPAnalogAlarm. It converts the BaseValue of the alarm's HighLimit and LowLimit,
' using a format object fetched from the item. Its ExecuteConversion does not call the base
' version, so these two limits are all this rule converts.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml
Imports Braretix
Imports Braretix.Shared
Imports Braretix.Gpl
Imports Braretix.Gpl.Conversion.Attributes
Imports Braretix.Gpl.Conversion.Tools
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Rules
Imports Braretix.Shared.Tools

Namespace Gfx.Rules

    <PriorityInfo(Priority.FirstClass)>
    Public Class IBacnetIPAlarmProviderRule
        Inherits ResourceValueConversionRule

        Public Sub New(owner As [Shared].Rules.RuleManager, xmlNode As XmlNode)
            MyBase.New(owner, xmlNode)
        End Sub

        Protected Overrides Function GetTraceItems(xmlNode As XmlNode) As List(Of String)
            Dim list As List(Of String) = MyBase.GetTraceItems(xmlNode)
            list.Add(String.Format("   The conversion rule is about lookup table entries also."))
            Return list
        End Function

        Protected Overrides Function ExecuteConversion(ByVal context As ProjectFormatConversionContext, ByVal item As Object) As Boolean
            Dim executed As Boolean = False

            ' Here FormatName is treated as a query path on the item, and the object it yields is
            ' passed as the format to both ChangeValue calls. The lookup happens even for items
            ' that turn out not to be alarm providers.
            Dim targetFormatObject As Object = ObjectTools.GetObjectFromQuery(item, FormatName)

            Dim alarmProvider As IBacnetIPAlarmProvider = TryCast(item, IBacnetIPAlarmProvider)

            ' Items of any other type, and alarms that are not analog, return False without any
            ' change.
            If ((alarmProvider IsNot Nothing) AndAlso (alarmProvider.AlarmProperty IsNot Nothing) AndAlso (TypeOf alarmProvider.AlarmProperty.Value Is BacnetIPAnalogAlarm)) Then

                Dim IpAnalogAlarm As BacnetIPAnalogAlarm = DirectCast(alarmProvider.AlarmProperty.Value, BacnetIPAnalogAlarm)

                executed = Tools.Units.ChangeValue(context, IpAnalogAlarm.HighLimit, targetFormatObject, {"BaseValue"}, Me, False)
                ' LowLimit is converted whatever the HighLimit conversion returned; a change to
                ' either limit reports True.
                executed = Tools.Units.ChangeValue(context, IpAnalogAlarm.LowLimit, targetFormatObject, {"BaseValue"}, Me, False) OrElse executed

            End If 'If

            Return executed

        End Function

    End Class

End Namespace 'Braretix.Gpl.Conversion.Gfx.Rules
