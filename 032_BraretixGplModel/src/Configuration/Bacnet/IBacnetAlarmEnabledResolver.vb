' One method that turns an untyped value into an enabled flag.
Namespace Configuration.Bacnet
Public Interface IBacnetAlarmEnabledResolver
    Function ResolveEnabled(value As Object) As Boolean
End Interface
End Namespace
