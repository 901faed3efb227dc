' Immutable event data for a switch of editor type: the new type, the previous type and the
' MainControl that owns the editor are all fixed by the constructor and exposed read-only.
Imports System.Xml.Serialization
Imports Braretix.Scheduler.UI.Enums

Namespace UI.Events

    Public Class EditorTypeChangedArgs
        Inherits EventArgs

#Region "Properties"

#Region "NewEditorType"

#Region "Members"

        Private m_NewEditorType As EditorType

#End Region

#Region "Properties"

        Public ReadOnly Property NewEditorType As EditorType
            Get
                Return Me.m_NewEditorType
            End Get

        End Property

#End Region

#End Region

#Region "OldEditorType"

#Region "Members"

        Private m_OldEditorType As EditorType

#End Region

#Region "Properties"

        Public ReadOnly Property OldEditorType As EditorType
            Get
                Return Me.m_OldEditorType
            End Get
        End Property

#End Region

#End Region

#Region "EditorOwner"

#Region "Members"

        Private m_EditorOwner As MainControl

#End Region

#Region "Properties"

        Public ReadOnly Property EditorOwner As MainControl
            Get
                Return Me.m_EditorOwner
            End Get

        End Property

#End Region

#End Region

#End Region

#Region "Constructors"

        ''' <summary>
        ''' The new type comes first and the old type second; both are EditorType, so swapped
        ''' arguments still compile but report the change backwards.
        ''' </summary>
        Public Sub New(newtype As EditorType, oldtype As EditorType, owner As MainControl)
            Me.m_NewEditorType = newtype
            Me.m_OldEditorType = oldtype
            Me.m_EditorOwner = owner
        End Sub

#End Region


    End Class

End Namespace
