' Wraps one reflected member together with its custom attributes. The attributes are read once in
' the constructor and then served through a read-only view that is created on first access.
Option Explicit On
Option Strict On
Option Infer Off

#Region " Imports "

Imports System.Collections.ObjectModel
Imports System.Reflection

#End Region

Namespace Properties
	Public Class DynamicMemberInfo

#Region " Fields "

		Private m_ReflectionMember As MemberInfo
		''' <summary>
		''' Filled only by the constructor. The read-only view wraps this same list rather than a
		''' copy of it.
		''' </summary>
		Private m_Attributes As New List(Of Attribute)
		Private m_ReadOnlyAttributes As ReadOnlyCollection(Of Attribute)

#End Region

#Region " Properties "

		Public ReadOnly Property MemberName() As String
			Get
				Return m_ReflectionMember.Name
			End Get
		End Property

		Public ReadOnly Property ReflectionMember() As MemberInfo
			Get
				Return m_ReflectionMember
			End Get
		End Property

		Public ReadOnly Property Attributes() As ReadOnlyCollection(Of Attribute)
			Get
				If m_ReadOnlyAttributes Is Nothing Then
					m_ReadOnlyAttributes = m_Attributes.AsReadOnly
				End If

				Return m_ReadOnlyAttributes
			End Get
		End Property

#End Region

#Region " Constructors "

		Public Sub New(reflectionMember As MemberInfo)
			m_ReflectionMember = reflectionMember
			' Passing True also collects attributes inherited from ancestor declarations of the
			' member, as the inherit flag of System.Attribute.GetCustomAttributes specifies.
			For Each attr As Attribute In System.Attribute.GetCustomAttributes(m_ReflectionMember, True)
				m_Attributes.Add(attr)
			Next
		End Sub

#End Region

	End Class
End Namespace
