' Identifies a ShortStack object by an object type and an instance number. It converts that pair
' to and from a packed 32-bit value, a serialization record, and the resource class mapped to the
' object type. The mapping works in both directions through MapToShortStackObjectAttribute on the
' members of ShortStackObjectIdentifierType, which is read by reflection.
Namespace Configuration.ShortStack
<Serializable()>
Public Class ShortStackObjectIdentifier
  Implements System.Runtime.Serialization.ISerializable

  Private m_ObjectType As ShortStackObjectIdentifierType
  Private m_InstanceId As Integer

#Region "Properties"

  Public Property ObjectType As ShortStackObjectIdentifierType
    Get
      Return Me.m_ObjectType
    End Get
    Set(value As ShortStackObjectIdentifierType)
      Me.m_ObjectType = value
    End Set
  End Property

  Public Property InstanceId As Integer
    Get
      Return Me.m_InstanceId
    End Get
    Set(value As Integer)
      Me.m_InstanceId = value
    End Set
  End Property

#End Region

#Region "Construction"

  Public Sub New()
  End Sub

  Public Sub New(objectType As ShortStackObjectIdentifierType, instanceId As Integer)
    Me.m_ObjectType = objectType
    Me.m_InstanceId = instanceId
  End Sub

  ''' <summary>
  ''' Unpacking example: 0x00C00005 gives ObjectType 3 (the value shifted right by 22) and
  ''' InstanceId 5 (the low 22 bits, masked with &amp;H3FFFFF).
  ''' </summary>
  Public Sub New(int32Value As UInt32)
    ' 10 MSB - ObjectType
    ' 22 LSB - InstanceId

    Me.m_ObjectType = CType((int32Value >> 22), ShortStackObjectIdentifierType)
    Me.m_InstanceId = CType((int32Value And &H3FFFFF), Integer)
  End Sub

  ''' <summary>
  ''' Finds the object type from the resource class through the attribute lookup; a class with no
  ''' mapping yields the enum's zero value.
  ''' </summary>
  Public Sub New(systemType As Type, instanceId As Integer)
    Me.m_ObjectType = GetAssociatedObjectIdentifierType(systemType)
    Me.m_InstanceId = instanceId
  End Sub

  ''' <summary>
  ''' Reads the same keys that GetObjectData writes, so renaming a key on either side stops the
  ''' record from round-tripping.
  ''' </summary>
  Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
    Me.m_ObjectType = CType(info.[GetInt32]("ObjectType"), ShortStackObjectIdentifierType)
    Me.m_InstanceId = info.[GetInt32]("InstanceId")
  End Sub

#End Region

  Public Overrides Function ToString() As String
    ' Uses the enum member's description text rather than its name, followed by a space and the
    ' instance number.
    Return [Shared].Tools.EnumTools.GetEnumMemberDescription(GetType(ShortStackObjectIdentifierType), Me.ObjectType) & " " & Me.InstanceId
  End Function

  Public Function ToUInt32() As UInt32
    ' Reverses the UInt32 constructor. InstanceId must stay within 0..4194303 (22 bits) or it
    ' overlaps the type bits. Example: type 3 and instance 5 give 12582917 (0x00C00005).
    Return CType((Convert.ToUInt32(Me.m_ObjectType) << 22) Or Me.m_InstanceId, UInt32)
  End Function

  Public Shared Operator =(identifier1 As ShortStackObjectIdentifier, identifier2 As ShortStackObjectIdentifier) As Boolean
    ' Both operands must be non-Nothing, because their properties are read directly; two
    ' identifiers are equal only if both fields match.
    Return identifier1.InstanceId = identifier2.InstanceId AndAlso identifier1.ObjectType = identifier2.ObjectType
  End Operator

  Public Shared Operator <>(identifier1 As ShortStackObjectIdentifier, identifier2 As ShortStackObjectIdentifier) As Boolean
    Return identifier1.InstanceId <> identifier2.InstanceId OrElse identifier1.ObjectType <> identifier2.ObjectType
  End Operator

  Private Sub ISerializable_GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
    info.AddValue("ObjectType", CInt(Me.ObjectType))
    info.AddValue("InstanceId", Me.m_InstanceId)
  End Sub

#Region "Methods"

  Private Function GetAssociatedObjectIdentifierType(systemType As Type) As ShortStackObjectIdentifierType
    For Each childFieldInfo As System.Reflection.FieldInfo In GetType(ShortStackObjectIdentifierType).GetFields(System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.[Public])
      ' Matches the attribute's ObjectType by exact type identity, so a subclass of a mapped class
      ' does not match; the first matching enum member wins.
      If childFieldInfo.IsDefined(GetType(MapToShortStackObjectAttribute), False) AndAlso CType(childFieldInfo.GetCustomAttributes(GetType(MapToShortStackObjectAttribute), False)(0), MapToShortStackObjectAttribute).ObjectType Is systemType Then
        Return CType(childFieldInfo.GetValue(Nothing), ShortStackObjectIdentifierType)
      End If
    Next

    ' Nothing converts to the enum's zero value here.
    Return Nothing
  End Function

  Public Function GetAssociatedResourceType() As Type
    ' Looks the member up by name. If ObjectType has no named member, ToString returns digits,
    ' GetField returns Nothing, and so does this method.
    Dim fieldInfo As System.Reflection.FieldInfo = GetType(ShortStackObjectIdentifierType).GetField(Me.ObjectType.ToString())

    If fieldInfo Is Nothing Then
      Return Nothing
    Else
      Dim attributes As Object() = fieldInfo.GetCustomAttributes(GetType(MapToShortStackObjectAttribute), False)

      If attributes.Length > 0 Then
        Return CType(attributes(0), MapToShortStackObjectAttribute).ObjectType
      End If
    End If

    Return Nothing
  End Function

#End Region

End Class
End Namespace
