' Event arguments naming a member and listing the attributes that were added to it and removed
' from it.
Option Explicit On
Option Strict On
Option Infer Off

#Region " Imports "

Imports System.Collections.Generic
Imports System.ComponentModel

#End Region

Namespace Properties
    Public Class MemberAttributesChangedEventArgs
        Inherits EventArgs

#Region " Fields "

        Private m_Member As ObjectMember
        Private m_AddedAttributes As New List(Of Attribute)
        Private m_RemovedAttributes As New List(Of Attribute)

#End Region

#Region " Properties "

        Public ReadOnly Property Member() As ObjectMember
            Get
                Return m_Member
            End Get
        End Property

        ''' <summary>
        ''' The internal list itself is returned, so a handler that changes it alters what later
        ''' handlers see.
        ''' </summary>
        Public ReadOnly Property AddedAttributes() As List(Of Attribute)
            Get
                Return m_AddedAttributes
            End Get
        End Property

        Public ReadOnly Property RemovedAttributes() As List(Of Attribute)
            Get
                Return m_RemovedAttributes
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(ByVal member As ObjectMember, ByVal addedAttributes As List(Of Attribute), ByVal removedAttributes As List(Of Attribute))
            m_Member = member

            ' The given lists are copied, so later changes to the caller's lists do not show here.
            ' Nothing yields an empty list, so neither property ever returns Nothing.
            If addedAttributes IsNot Nothing Then
                m_AddedAttributes.AddRange(addedAttributes)
            End If

            If removedAttributes IsNot Nothing Then
                m_RemovedAttributes.AddRange(removedAttributes)
            End If
        End Sub

#End Region

    End Class
End Namespace
