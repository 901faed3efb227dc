Imports System.Collections.Generic
Imports Braretix.Shared.Runtime
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

Namespace Lon
	Public Class ChangeTypeConfiguration

#Region " Fields "

		''' <summary>
		''' Defaults to True, so a type in both lists is allowed unless this is switched off.
		''' </summary>
		Private m_IncludedTypesDominating As Boolean = True
		Private m_IncludedTypes As New List(Of IObjectMemberEvaluator)
		Private m_ExcludedTypes As New List(Of IObjectMemberEvaluator)

#End Region

#Region " Properties "

		''' <summary>
		''' Returns True if the included types list should dominate the
		''' excluded types list
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property IncludedTypesDominating() As Boolean
			Get
				Return m_IncludedTypesDominating
			End Get
			Set(ByVal Value As Boolean)
				m_IncludedTypesDominating = Value
			End Set
		End Property

		''' <summary>
		''' Returns the types that are included in the changing operation
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property IncludedTypes() As List(Of IObjectMemberEvaluator)
			Get
				Return m_IncludedTypes
			End Get
		End Property

		''' <summary>
		''' Returns the types that are excluded from the changing operation
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property ExcludedTypes() As List(Of IObjectMemberEvaluator)
			Get
				Return m_ExcludedTypes
			End Get
		End Property

#End Region

#Region " Methods "

		''' <summary>
		''' Returns True if the type could be changed by the NV type changer operation,
		''' and False otherwise.
		''' </summary>
		''' <param name="type"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function IsConvenientType(ByVal type As TreeNodeBase) As Boolean

			If type Is Nothing OrElse String.IsNullOrEmpty(type.Name) Then
				Return False
			End If

			' Check included / excluded types
			If Me.IncludedTypesDominating Then
				' When included types dominate, a type in both lists is allowed, because the
				' included check runs first.
				If Me.IsInside(type, Me.IncludedTypes) Then
					Return True
				ElseIf Me.IsInside(type, Me.ExcludedTypes) Then
					Return False
				End If

			Else
				' Otherwise exclusion wins and the included list is not consulted at all.
				If Me.IsInside(type, Me.ExcludedTypes) Then
					Return False
				End If
			End If

			' A type in neither list is allowed, so with both lists empty every named type can be
			' changed.
			Return True

		End Function

		''' <summary>
		''' Matches each evaluator against the node's info; an empty list never matches.
		''' </summary>
		Private Overloads Function IsInside(ByVal type As TreeNodeBase, ByVal items As List(Of IObjectMemberEvaluator)) As Boolean

			For Each item As IObjectMemberEvaluator In items
				If item.IsObjectMemberValueEqualTo(type.NodeInfo) Then
					Return True
				End If
			Next

			Return False

		End Function

#End Region

	End Class
End Namespace
