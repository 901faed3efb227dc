' Holds a list of ASN member descriptors that can be sorted in place by their Order value and
' searched by tag number or primitive type, returning the first match.
Namespace Asn
    Public Class AsnMemberCollection
        Inherits List(Of AsnMemberInfo)

        Public Sub New()
            ' Do nothing
        End Sub

        Public Sub SortByOrderNumber()
            ' List.Sort is not stable, so members that share an Order value may end up in any
            ' relative order.
            Sort(AddressOf OnCompareTagNumbersByOrder)
        End Sub

        Private Function OnCompareTagNumbersByOrder(ByVal member1 As AsnMemberInfo, ByVal member2 As AsnMemberInfo) As Integer
            Return Comparer.Default.Compare(member1.Order, member2.Order)
        End Function

        ''' <summary>
        ''' Scans in current list order, so when tag numbers repeat, the result depends on whether
        ''' SortByOrderNumber ran first; returns Nothing when no member matches.
        ''' </summary>
        Public Function GetMemberFromTagNumber(ByVal tagNumber As Integer) As AsnMemberInfo

            For Each member As AsnMemberInfo In Me
                If member.TagNumber = tagNumber Then
                    Return member
                End If
            Next member

            Return Nothing
        End Function

        Public Function GetMemberFromPrimitiveType(ByVal primitiveType As AsnPrimitiveType) As AsnMemberInfo
            For Each member As AsnMemberInfo In Me
                If member.PrimitiveDataType = primitiveType Then
                    Return member
                End If
            Next

            Return Nothing
        End Function
    End Class
End Namespace
