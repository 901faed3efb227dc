' Holds enumeration groups in a list with name-based access and searches that span the groups.
' Name access and Contains both use IndexOf, a linear, case-insensitive scan. Each enumeration
' search asks the groups one at a time and returns the first non-Nothing result, and Clone
' deep-copies each group in order.
Imports Braretix.Shared.Collections

Namespace CustomEnumerations

    ''' <summary>
    ''' Collection of <see cref="EnumerationGroup">enumeration groups</see>
    ''' </summary>
    Public Class EnumerationGroupCollection

        Inherits PowerList(Of EnumerationGroup)

        Implements ICloneable

        Public Sub New()
            MyBase.New()
        End Sub

#Region " PROPERTIES "

        ''' <summary>
        ''' Returns Nothing for an unknown name instead of throwing. Me.Item(index) resolves to the
        ''' base class's integer indexer, not back to this one.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As EnumerationGroup
            Get
                Dim index As Integer = Me.IndexOf(name)

                If index = -1 Then
                    Return Nothing
                End If

                Return Me.Item(index)
            End Get
        End Property

#End Region

#Region " METHODS "

        ''' <summary>
        ''' Uses invariant-culture, case-insensitive comparison and returns the first match, so
        ''' "Motors" finds a group named "MOTORS". An empty collection or no match gives -1.
        ''' </summary>
        Public Overloads Function IndexOf(ByVal name As String) As Integer

            For index As Integer = 0 To Me.Count - 1
                If String.Equals(Me.Item(index).Name, name, StringComparison.InvariantCultureIgnoreCase) = True Then
                    Return index
                End If
            Next

            Return -1

        End Function

        Public Overloads Function Contains(ByVal name As String) As Boolean
            Return Me.IndexOf(name) <> -1
        End Function

        ''' <summary>
        ''' Groups are searched in list order, and each one searches its own enumerations before its
        ''' subgroups, so with duplicate keys the earliest group in the list wins.
        ''' </summary>
        Public Function GetEnumerationFromKey(ByVal key As String) As Enumeration

            For Each group As EnumerationGroup In Me
                Dim enumeration As Enumeration = group.GetEnumerationFromKey(key)
                If enumeration IsNot Nothing Then
                    Return enumeration
                End If
            Next

            Return Nothing

        End Function

        Public Function GetEnumerationFromName(ByVal name As String) As Enumeration

            For Each group As EnumerationGroup In Me
                Dim enumeration As Enumeration = group.GetEnumerationFromName(name)
                If enumeration IsNot Nothing Then
                    Return enumeration
                End If
            Next

            Return Nothing

        End Function

        Public Function GetEnumerationFromMembers(ByVal members As List(Of EnumMemberLookupInfo), ByVal exactMembers As Boolean) As Enumeration

            For Each group As EnumerationGroup In Me
                Dim enumeration As Enumeration = group.GetEnumerationFromMembers(members, exactMembers)
                If enumeration IsNot Nothing Then
                    Return enumeration
                End If
            Next

            Return Nothing

        End Function

#End Region

#Region " ICloneable "

        ''' <summary>
        ''' Each group is deep-copied through EnumerationGroup.Clone, so the copy shares no groups
        ''' with the original.
        ''' </summary>
        Public Function Clone() As EnumerationGroupCollection
            Dim other As New EnumerationGroupCollection()

            For Each group As EnumerationGroup In Me
                other.Add(group.Clone())
            Next

            Return other
        End Function

        Private Function Clone_ICloneable() As Object Implements ICloneable.Clone
            Return Me.Clone()
        End Function

#End Region

    End Class

End Namespace
