Namespace Lon.AX.Protocol.v2
''' <summary>
''' Caches, per message type, the members that carry a Decodable attribute. They are kept sorted by
''' decode order, so the binary layout is read field by field in sequence.
''' </summary>
Public Class MessageInfoDictionary

  ' ----- Fields
  Private Shared m_Entries As New Dictionary(Of Type, List(Of DecodeMemberInfo))

  ' ----- Methods
  Public Shared Function GetInfo(messageType As Type) As List(Of DecodeMemberInfo)
    ' A type is reflected over only on its first request. Later calls reuse the cached list.
    If Not m_Entries.ContainsKey(messageType) Then
      ' Read expected members from metadata
      ReadMembers(messageType)
    End If
    Return m_Entries(messageType)
  End Function

  Private Shared Sub ReadMembers(messageType As Type)
    Dim myDecodableAttributes As Object()

    Dim myDecodeMembers As List(Of DecodeMemberInfo)
    myDecodeMembers = New List(Of DecodeMemberInfo)()

    ' Look for every member flagged with the Decodable attribute
    Dim members As Reflection.MemberInfo()

    ' Private members are included, so private size fields take part in decoding. Shared members
    ' are not included because only instance members are requested.
    members = messageType.GetMembers(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.GetField Or Reflection.BindingFlags.GetProperty)
    Dim member As Reflection.MemberInfo
    For Each member In members
      myDecodableAttributes = member.GetCustomAttributes(GetType(DecodableAttribute), True)
      ' Only the first Decodable attribute found on a member is used.
      If myDecodableAttributes.Length > 0 Then
        ' The attribute was added to the field;
        ' add the field and its associated attribute to the list
        AddMember(myDecodeMembers, member, myDecodableAttributes(0))
      End If
    Next

    ' Add the collection to the internal dictionary
    m_Entries.Add(messageType, myDecodeMembers)
  End Sub

  ''' <summary>
  ''' Inserts before the first entry with a higher order, keeping the list ascending. An equal order
  ''' goes after the entries already present. Example: orders 0, 2 plus a new 1 give 0, 1, 2.
  ''' </summary>
  Private Shared Sub AddMember(collection As List(Of DecodeMemberInfo), member As Reflection.MemberInfo, decodeInfo As DecodableAttribute)
    ' Search for the proper index to insert the new member
    ' This keeps the collection sorted among decodable attributes
    Dim myOrder As Integer
    For myOrder = 0 To collection.Count - 1
      If collection(myOrder).DecodeInfo.DecodeOrder > decodeInfo.DecodeOrder Then
        collection.Insert(myOrder, New DecodeMemberInfo(member, decodeInfo))
        Return
      End If
    Next

    ' Append the item at the end of the collection
    collection.Add(New DecodeMemberInfo(member, decodeInfo))
  End Sub

End Class
End Namespace
