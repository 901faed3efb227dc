' A list of favorite groups whose names stay unique regardless of case. A group inserted with a
' taken name is renamed to the next free numbered name, except while the list is being
' deserialized. Each member's Name is also watched, so renaming a group to a taken name throws and
' the change is refused. Handlers are added on insert and removed on removal.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections

Namespace Configuration
    <Serializable()>
    Public Class FavoriteGroupCollection
        Inherits PowerList(Of FavoriteGroup)

#Region "Public Properties"
        Default Public ReadOnly Property favoriteGroup(name As String) As FavoriteGroup
            Get
                ' Returns the first group whose name matches case-insensitively, or Nothing.
                Return Me.FirstOrDefault(Function(g) String.Equals(g.Name.Value, name, StringComparison.InvariantCultureIgnoreCase))
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#Region "Public Methods"
        Public Function IsFavoriteGroupExists(groupName As String) As Boolean
            Return Me.Any(Function(f) String.Equals(f.Name.Value, groupName, StringComparison.InvariantCultureIgnoreCase))
        End Function

        Public Function GetNextAvailableName(groupName As String) As String
            Dim nString = If(String.IsNullOrEmpty(groupName), "New Group", groupName)

            Dim groupNameCandiate As String = nString
            Dim c As Integer = 1
            ' Suffixes go onto the base name, not onto the previous candidate. With "New Group"
            ' and "New Group 1" taken, the result is "New Group 2".
            While IsFavoriteGroupExists(groupNameCandiate)
                groupNameCandiate = nString & " " & CStr(c)
                c += 1
            End While

            Return groupNameCandiate
        End Function
#End Region

#Region "Protected Methods"
        Protected Overrides Function OnInserting(index As Integer, value As FavoriteGroup) As Boolean
            If Not Me.Deserializing AndAlso IsFavoriteGroupExists(value.Name.Value) Then
                ' The group is renamed before it joins the list and before its handler is
                ' attached, so the check in OnGroupNameValueChanging doesn't run here. Save
                ' commits the new name.
                value.Name.Value = GetNextAvailableName(value.Name.Value)
                value.Name.Save()
            End If

            Return MyBase.OnInserting(index, value)
        End Function

        Protected Overrides Sub OnInserted(index As Integer, value As FavoriteGroup)
            AddHandler value.Name.ValueChanging, AddressOf OnGroupNameValueChanging
            MyBase.OnInserted(index, value)
        End Sub

        Protected Overrides Sub OnRemoved(index As Integer, value As FavoriteGroup)
            RemoveHandler value.Name.ValueChanging, AddressOf OnGroupNameValueChanging
            MyBase.OnRemoved(index, value)
        End Sub

        Private Sub OnGroupNameValueChanging(sender As Object, e As [Shared].Properties.PropertyValueChangingEventArgs)
            ' Every member is checked, including the group being renamed, so changing only the
            ' case of a group's own name also throws.
            If Me.Any(Function(item) String.Equals(item.Name.Value, CType(e.NewValue, String), StringComparison.InvariantCultureIgnoreCase)) Then
                'Throw to cancel set
                Throw New ArgumentException(String.Format("The favorite group '{0}' already exist.", e.NewValue))
            End If
        End Sub

#End Region

    End Class
End Namespace
