Namespace Forms
''' <summary>
''' This class represents a command that can be add on the System Menu of a
''' window.
''' </summary>
Public Class SystemMenuCommand
    ''' <summary>
    ''' The internal name of the command. This name will be used when you
    ''' register a callback on a command.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property
    Private m_Name As String

    ''' <summary>
    ''' The display name of the command. This name will be used for the menu
    ''' item on the system menu.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            Return m_DisplayName
        End Get
    End Property
    Private m_DisplayName As String

    ''' <summary>
    ''' This action is invoked when the command is clicked on the system menu.
    ''' </summary>
    Public ReadOnly Property Callback() As Action(Of SystemMenuCommand)
        Get
            Return m_Callback
        End Get
    End Property
    Private m_Callback As Action(Of SystemMenuCommand)

    ''' <summary>
    ''' The ID created for this command in the system menu of the window.
    ''' </summary>
    Public ReadOnly Property SystemMenuId As Integer
        Get
            Return m_SystemMenuId
        End Get
    End Property
    ''' <summary>
    ''' Stays 0 until the manager inserts the command into a system menu.
    ''' </summary>
    Private m_SystemMenuId As Integer

    ''' <summary>
    ''' This constructor is used to create the system menu command that will
    ''' be added on the window.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal displayName As String, ByVal callback As Action(Of SystemMenuCommand))
        ' Callback must not be Nothing: SystemMenuNativeWindow invokes it without checking it
        ' first.
        Me.m_Name = name
        Me.m_DisplayName = displayName
        Me.m_Callback = callback
    End Sub

    ''' <summary>
    ''' Used internally by the manager to know which menu item belongs to this command.
    ''' </summary>
    Friend Sub SetSystemMenuId(ByVal id As Integer)
        ' The manager assigns IDs from 1000 upward in insertion order. WndProc matches clicks
        ' against this ID, so it must stay unique per window.
        Me.m_SystemMenuId = id
    End Sub

End Class
End Namespace
