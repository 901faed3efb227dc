' Keeps a list of ObjectActionInfo entries that is unique by Text, ignoring case, along with a
' resource object and its control. RegisterAction and UnregisterAction both find entries by text
' through GetAction. GetAction scans RegisteredActions, a read-only view over the same list, so
' callers see every addition and removal but cannot change the list directly.
Imports System.Collections.ObjectModel
Imports Braretix.Gpl.Model

Namespace UIPlatforms.Common
    Public Class ResourceActionCollection
        Private m_ResourceInfo As Object
        Private m_ResourceControl As System.Windows.Forms.Control
        Private m_Actions As List(Of ObjectActionInfo) = New List(Of ObjectActionInfo)
        ''' <summary>
        ''' The read-only wrapper is built once over m_Actions and reflects later Add and Remove
        ''' calls on that list.
        ''' </summary>
        Private m_ReadOnlyActions As ReadOnlyCollection(Of ObjectActionInfo) = New ReadOnlyCollection(Of ObjectActionInfo)(m_Actions)

        Public Property ResourceInfo() As Object
            Get
                Return m_ResourceInfo
            End Get
            Set(ByVal value As Object)
                m_ResourceInfo = value
            End Set
        End Property

        Public Property ResourceControl() As System.Windows.Forms.Control
            Get
                Return m_ResourceControl
            End Get
            Set(ByVal value As System.Windows.Forms.Control)
                m_ResourceControl = value
            End Set
        End Property

        Public ReadOnly Property RegisteredActions() As ReadOnlyCollection(Of ObjectActionInfo)
            Get
                Return m_ReadOnlyActions
            End Get
        End Property

        Public Sub RegisterAction(ByVal actionInfo As ObjectActionInfo)
            ' An action whose text matches an existing one, such as "Save" against "SAVE", is
            ' silently dropped, and the first registration is kept.
            If (GetAction(actionInfo.Text) Is Nothing) Then
                m_Actions.Add(actionInfo)
            End If
        End Sub

        Public Sub UnregisterAction(ByVal actionInfo As ObjectActionInfo)
            Dim action As ObjectActionInfo = GetAction(actionInfo.Text)
            If action IsNot Nothing Then
                ' Removes the stored entry found by text, which may be a different instance than
                ' the argument.
                m_Actions.Remove(action)
            End If
        End Sub

        Private Function GetAction(ByVal actionText As String) As ObjectActionInfo
            For Each actionInfo As ObjectActionInfo In RegisteredActions
                If String.Equals(actionInfo.Text, actionText, System.StringComparison.InvariantCultureIgnoreCase) Then
                    Return actionInfo
                End If
            Next
            Return Nothing
        End Function
    End Class
End Namespace
