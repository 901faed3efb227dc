' Checks that an object's identity key is not shared, ignoring case, with another object in its
' sibling set. The check needs both the key provider and the sibling-driven interfaces.
Namespace Identity
Public Class IdentityKeyValidationHelper

#Region "Public methods"
	Public Shared Function CanValidateIdentityKey(obj As Object) As Boolean
		Return ObjectIdentityHelper.CanProvideIdentityKey(obj) AndAlso ObjectIdentityHelper.CanProvideIdentityKeySiblings(obj)
	End Function

	Public Shared Sub ValidateIdentityKey(obj As Object)
		ValidateIdentityKeyUniqueness(obj)
	End Sub

	Public Shared Sub ValidateIdentityKeyUniqueness(obj As Object)
		Dim identityKey As String = ObjectIdentityHelper.GetIdentityKey(obj)

		Dim siblings As List(Of IIdentityKeyDriven) = Nothing
		' Lowercasing matches the sibling map's keys; the object itself appears in its own group,
		' so a count above 1 means another object has the key, e.g. "Item1" and "ITEM1".
		If ObjectIdentityHelper.GetIdentityKeySiblings(obj).TryGetValue(identityKey.ToLower, siblings) AndAlso siblings.Count > 1 Then
			Throw New IdentityException(String.Format("'{0}' is already used by another object.", identityKey))
		End If
	End Sub
#End Region
End Class
End Namespace
