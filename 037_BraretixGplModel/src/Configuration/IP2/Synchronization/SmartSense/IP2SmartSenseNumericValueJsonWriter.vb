' Writes a SmartSense numeric value to JSON through the base value writer, emitting minimum and
' maximum only when the value's UseRange flag is set.
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Json
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Configuration.IP2.Synchronization.SmartSense

	<ObjectAttributeProvider(GetType(IP2SmartSenseNumericValueJsonAttributeProvider))>
	Public Class IP2SmartSenseNumericValueJsonWriter
		Inherits IP2SmartSenseValueJsonWriter

		Public Shadows Property ObjectToWrite() As SmartSenseNumericValue
			Get
				' The shadowed property shares the base class's stored object, so this cast throws
				' if a non-numeric value was assigned through the base property.
				Return DirectCast(MyBase.ObjectToWrite, SmartSenseNumericValue)
			End Get
			Set(ByVal value As SmartSenseNumericValue)
				MyBase.ObjectToWrite = value
			End Set
		End Property

		Public Overrides Function CanWrite(objectType As Type) As Boolean
			' Accepts the numeric type and any type derived from it.
			Return GetType(SmartSenseNumericValue).IsAssignableFrom(objectType)
		End Function

		Protected Overrides Function ShouldWriteProperty(ByVal prop As ObjectProperty) As Boolean
			Dim value As Boolean
			' Minimum and maximum follow UseRange alone. The base rules, including the
			' user-configurable check, are not consulted for them.
			If prop Is ObjectToWrite.Minimum OrElse prop Is ObjectToWrite.Maximum Then
				value = ObjectToWrite.UseRange.Value
			Else
				value = MyBase.ShouldWriteProperty(prop)
			End If
			Return value
		End Function
	End Class
End Namespace
