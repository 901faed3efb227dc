' Holds the sender and the ToolAttribute command for a commanding event, both fixed at
' construction and exposed read-only.
Option Strict On
Option Explicit On

Imports Braretix.Scheduler.UI.Enums.Attributes

Namespace Model.Events

Public Class CommandingActionArgs :  Inherits EventArgs
    Private m_Commnad As ToolAttribute

    Private m_Owner As Object
    Public ReadOnly Property Command As ToolAttribute
        Get
            Return m_Commnad
        End Get
    End Property

    Public ReadOnly Property Owner As Object
        Get
            Return m_Owner
        End Get
    End Property

    Public Sub New(owner As Object, value As ToolAttribute)
        m_Owner = owner
        m_Commnad = value
    End Sub
End Class

''' <summary>
''' Adds no members, so handlers can tell an editing request from other commands by the argument
''' type alone.
''' </summary>
Public Class EditingRequestArgs :  Inherits CommandingActionArgs

    Public Sub New(owner As Object, value As ToolAttribute)
        MyBase.New(owner, value)
    End Sub

End Class

End Namespace
