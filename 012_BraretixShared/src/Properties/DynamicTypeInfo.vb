' Describes one type and caches reflection lookups of its members by name. GetObjectMemberInfo
' searches the type itself first, then walks up the base types, and stores whatever it finds.
' GetObjectMemberAttributes builds on that lookup and hands out a copy of the found member's
' attributes.
Namespace Properties
	Public Class DynamicTypeInfo

#Region " Fields "

		Private m_Type As Type
		Private m_Members As New Dictionary(Of String, DynamicMemberInfo)

#End Region

#Region " Properties "

		Public ReadOnly Property Type() As Type
			Get
				Return m_Type
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New(type As Type)
			m_Type = type
		End Sub

#End Region

#Region " Methods "

		Public Function GetObjectMemberInfo(memberName As String) As DynamicMemberInfo
			SyncLock m_Members
				Dim memberInfo As DynamicMemberInfo = Nothing
				' Misses are cached too. When no member is found, Nothing is stored under the
				' name, so later calls return Nothing without searching again.
				If Not m_Members.TryGetValue(memberName, memberInfo) Then
					Dim reflectionMembers As Reflection.MemberInfo() = m_Type.GetMember(memberName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.GetField Or Reflection.BindingFlags.GetProperty)
					' A base type's private member (e.g. the property fields of a BACnet object subclassed by the emulator) is found on that base type.
					Dim baseType As Type = m_Type.BaseType
					While reflectionMembers.Length = 0 AndAlso baseType IsNot Nothing
						reflectionMembers = baseType.GetMember(memberName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
						baseType = baseType.BaseType
					End While
					If reflectionMembers.Length > 0 Then
						' When several members share the name, only the first one returned by
						' GetMember is kept.
						memberInfo = New DynamicMemberInfo(reflectionMembers(0))
					End If

					m_Members.Add(memberName, memberInfo)
				End If

				Return memberInfo
			End SyncLock
		End Function

		Public Function GetObjectMemberAttributes(memberName As String) As List(Of Attribute)
			Dim memberInfo As DynamicMemberInfo = Me.GetObjectMemberInfo(memberName)
			If memberInfo IsNot Nothing Then
				' A new list is returned, so callers may change it without touching the cached
				' attributes. An unknown name yields an empty list.
				Return New List(Of Attribute)(memberInfo.Attributes)
			Else
				Return New List(Of Attribute)
			End If
		End Function

#End Region

	End Class
End Namespace
