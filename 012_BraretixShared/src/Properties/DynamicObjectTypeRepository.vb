' Keeps one process-wide cache of DynamicTypeInfo objects keyed by Type, so each type is described
' once and its member lookups are reused. The member helpers fetch or create the type entry and
' delegate to it.
Namespace Properties
	Public Class DynamicObjectTypeRepository

		Private Shared m_TypesInformation As New Dictionary(Of Type, DynamicTypeInfo)

		Public Shared Function GetTypeInfo(objectType As Type) As DynamicTypeInfo
			' The lock covers lookup and insertion together, so two threads asking for the same
			' new type receive the same instance.
			SyncLock m_TypesInformation
				Dim typeInfo As DynamicTypeInfo = Nothing
				m_TypesInformation.TryGetValue(objectType, typeInfo)

				If typeInfo Is Nothing Then
					typeInfo = New DynamicTypeInfo(objectType)
					m_TypesInformation.Add(objectType, typeInfo)
				End If

				Return typeInfo
			End SyncLock
		End Function

		Public Shared Function GetObjectMemberInfo(objectType As Type, memberName As String) As DynamicMemberInfo
			Return GetTypeInfo(objectType).GetObjectMemberInfo(memberName)
		End Function

		Public Shared Function GetObjectMemberAttributes(objectType As Type, memberName As String) As List(Of Attribute)
			Return GetTypeInfo(objectType).GetObjectMemberAttributes(memberName)
		End Function

	End Class
End Namespace
