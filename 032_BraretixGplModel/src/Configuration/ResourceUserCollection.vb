Imports Braretix.Shared.Collections

Namespace Configuration
	''' <summary>
    ''' Represents a collection of loads associated with a resource usage
    ''' </summary>
    <Serializable()>
    Public Class ResourceUserCollection
        Inherits PowerList(Of ResourceUserInfo)

#Region " Fields "

        ''' <summary>
        ''' Set only by the constructor; the collection has no way to be moved to another resource.
        ''' </summary>
        Private m_ResourceInfo As ResourceUsageInfo

#End Region

#Region " Ctors "

        Public Sub New(resource As ResourceUsageInfo)
            m_ResourceInfo = resource
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the Resource usage info associated to the collection of users
        ''' </summary>
        Public ReadOnly Property ResourceInfo As ResourceUsageInfo
            Get
                Return m_ResourceInfo
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Checks if the collection contains the specified <see cref="IResourceUser"/>
        ''' </summary>
        Public Overloads Function Contains(resourceUser As IResourceUser) As Boolean
            Return (IndexOf(resourceUser) >= 0)
        End Function

        ''' <summary>
        ''' Search the index of the first <see cref="ResourceUserInfo"/> that contains the specified <see cref="IResourceUser"/>
        ''' </summary>
        ''' <param name="resourceUser">The <see cref="IResourceUser"/></param>
        ''' <returns>The founded index or -1 if not found</returns>
        Public Overloads Function IndexOf(resourceUser As IResourceUser) As Integer

            ' Try to find the SPECIFIC resource user (equal test)
            For i As Integer = 0 To Me.Count - 1
                ' Uses reference identity (Is), not Equals, so a different instance that compares
                ' equal is not found.
                If Me(i).User Is resourceUser Then
                    Return i
                End If
            Next

            Return -1
        End Function

        ''' <summary>
        ''' Removes the specified <see cref="IResourceUser"/> from the collection
        ''' </summary>
        ''' <param name="resourceUser">The resource user to remove</param>
        ''' <returns>True if the resource user was removed, false otherwise</returns>
        Public Overloads Function Remove(resourceUser As IResourceUser) As Boolean
            Dim index As Integer = Me.IndexOf(resourceUser)
            If index >= 0 Then
                ' Removes only the first entry for this user; if the same user was added twice,
                ' the other entry stays.
                Me.RemoveAt(index)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns the lowest UserIndex that no entry uses, e.g. with entries at indexes 0, 1 and 3
        ''' it returns 2; on an empty collection it returns 0. The loop ends because the collection
        ''' is finite. The cost is one full scan per index tried.
        ''' </summary>
        Friend Function GetFirstResourceIndex() As Integer
            Dim index As Integer = 0

            While (True)
                If GetUsersWithIndex(index).Count = 0 Then
                    Exit While
                End If

                index += 1
            End While

            Return index
        End Function

        ''' <summary>
        ''' Gets the <see cref="ResourceUserInfo"/> for the specified <see cref="IResourceUser"/> resource user
        ''' </summary>
        ''' <param name="resourceUser">The resource user to find</param>
        ''' <returns>The <see cref="ResourceUserInfo"/> if found, null otherwise</returns>
        Public Function GetUserInfo(resourceUser As IResourceUser) As ResourceUserInfo
            For Each item As ResourceUserInfo In Me
                ' Reference identity, as in IndexOf; the first matching entry wins.
                If item.User Is resourceUser Then
                    Return item
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the list of users that shares the specified index
        ''' </summary>
        ''' <param name="index">The index to test</param>
        ''' <returns>The list of loads</returns>
        Public Function GetUsersWithIndex(index As Integer) As List(Of ResourceUserInfo)
            ' A new list is built on every call, so changes to it do not affect the collection.
            Dim result As New List(Of ResourceUserInfo)

            For Each item As ResourceUserInfo In Me
                If item.UserIndex = index Then
                    result.Add(item)
                End If
            Next

            Return result
        End Function

#End Region

    End Class

End Namespace
