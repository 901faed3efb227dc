' Holds network variable links and can keep at most one link per SubnetNodeId when
' AllowDuplicateSubnetNodeId is turned off. Sort orders links by that packed subnet and node
' value.
Namespace Lon
    Public Class NetworkVariableLinkCollection : Inherits Braretix.Shared.Collections.PowerList(Of NetworkVariableLink)

        Private m_AllowDuplicateSubnetNodeId As Boolean

        ''' <summary>
        ''' Duplicates are allowed by default; turning the flag off later blocks only new inserts
        ''' and leaves existing duplicates in place.
        ''' </summary>
        Public Sub New()
            m_AllowDuplicateSubnetNodeId = True
        End Sub

        Public Property AllowDuplicateSubnetNodeId() As Boolean
            Get
                Return m_AllowDuplicateSubnetNodeId
            End Get
            Set(ByVal value As Boolean)
                m_AllowDuplicateSubnetNodeId = value
            End Set
        End Property

        Public Overrides Sub Sort()
            MyBase.Sort(AddressOf CompareNetworkVariableLink)
        End Sub

        ''' <summary>
        ''' Orders by SubnetNodeId ascending; links on the same subnet and node compare as equal
        ''' whatever their variable.
        ''' </summary>
        Private Function CompareNetworkVariableLink(ByVal x As NetworkVariableLink, ByVal y As NetworkVariableLink) As Integer
            If x.SubnetNodeId < y.SubnetNodeId Then
                Return -1
            ElseIf x.SubnetNodeId = y.SubnetNodeId Then
                Return 0
            Else
                Return 1
            End If
        End Function

        ''' <summary>
        ''' When duplicates are disallowed, any link already present with the same SubnetNodeId
        ''' makes this return False without consulting the base class; ContainsSubnetNodeId does
        ''' this check with a linear scan.
        ''' </summary>
        Protected Overrides Function OnInserting(ByVal index As Integer, ByVal value As NetworkVariableLink) As Boolean
            If Not m_AllowDuplicateSubnetNodeId AndAlso ContainsSubnetNodeId(value) Then Return False
            Return MyBase.OnInserting(index, value)
        End Function

        Private Function ContainsSubnetNodeId(ByVal value As NetworkVariableLink) As Boolean
            Using en As IEnumerator(Of NetworkVariableLink) = GetEnumerator()
                While en.MoveNext
                    If en.Current.SubnetNodeId = value.SubnetNodeId Then Return True
                End While
            End Using
            Return False
        End Function

    End Class
End Namespace
