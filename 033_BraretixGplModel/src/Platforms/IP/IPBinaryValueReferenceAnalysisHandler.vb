' Finds the alarm providers whose analog alarm names a given binary value as its inhibit input,
' and records one analog-alarm reference per provider under that binary value.
Imports Braretix.Gpl.Model.Configuration.IP

Namespace Platforms.IP
  Public Class IPBinaryValueReferenceAnalysisHandler
    Inherits ObjectReferenceAnalysisHandler

    Public Overrides Function AnalyzeReferences(ByVal analyzer As ReferenceAnalyzer, ByVal referenceable As IReferenceable, ByVal result As ReferenceAnalysisResult) As Boolean

      Dim binaryValue As BacnetIPBinaryValueResource = TryCast(referenceable, BacnetIPBinaryValueResource)
      If binaryValue Is Nothing Then
        Return False
      End If

      ' The null-conditional makes a provider without an alarm property fail the TypeOf test and
      ' drop out. Only analog alarms are kept, and the stored inhibit number is compared directly
      ' with the binary value's index.
      Dim alarmProviders As List(Of IBacnetIPAlarmProvider) = (From provider In analyzer.Project.ResourceManager.GetResources(Of IBacnetIPAlarmProvider)(True) Where TypeOf provider.AlarmProperty?.Value Is BacnetIPAnalogAlarm AndAlso DirectCast(provider.AlarmProperty.Value, BacnetIPAnalogAlarm).AlarmInhibitBinaryValue.Value = binaryValue.Index).ToList()

      ' Every match is recorded whatever the query scope. The result is True when at least one
      ' match was found.
      For Each p As IBacnetIPAlarmProvider In alarmProviders
        result.References(referenceable).Add(New IPAnalogAlarmReferenceInfo(referenceable, CType(referenceable, BacnetIPBinaryValueResource), p))
      Next

      Return alarmProviders.Count > 0
    End Function

  End Class
End Namespace
