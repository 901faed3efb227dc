' Base for classes that serialize through reflection rather than hand-written ISerializable code.
' GetObjectData writes each selected member under its own name or its XmlElementName, and
' deserialization copies the stored values back into the same members. A derived class must
' provide the (info, context) constructor and call the base one, which keeps the info until the
' formatter's OnDeserialization callback. By default members are filled in that callback, once the
' whole graph exists; OnAfterDeserialization then runs and the kept info and context are dropped.
Imports System.Runtime.Serialization
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Security.Permissions
Imports System.ComponentModel

Namespace Serialization

  <Serializable()> _
  Public MustInherit Class SerializableObject
    Implements ISerializable, IDeserializationCallback

    <NonSerialized()> _
    Private m_Info As SerializationInfo
    <NonSerialized()> _
    Private m_Context As StreamingContext?
    <NonSerialized()> _
    Private m_Deserializing As Boolean
    <NonSerialized()> _
    Private m_Deserialized As Boolean

    ''' <summary>
    ''' Overriding this to True fills members inside the constructor, before the rest of the graph
    ''' is finished. The default False defers the filling to OnDeserialization.
    ''' </summary>
    Protected Overridable ReadOnly Property DeserializeAtConstruction As Boolean
      Get
        Return False
      End Get
    End Property

    Protected ReadOnly Property Deserializing As Boolean
      Get
        Return m_Deserializing
      End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Deserialized As Boolean
      Get
        Return m_Deserialized
      End Get
    End Property

    Protected ReadOnly Property StreamingContext As StreamingContext?
      Get
        Return m_Context
      End Get
    End Property

    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Deserialized stays True for the object's lifetime, while Deserializing is cleared only at
    ''' the end of OnDeserialization.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      m_Info = info
      m_Context = context
      m_Deserializing = True
      m_Deserialized = True

      If DeserializeAtConstruction Then
        SetObjectData(info)
      End If
    End Sub

    Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
      SerializeObject(Me, info)
    End Sub

    ''' <summary>
    ''' Runs once the formatter has completed the graph. The info kept by the constructor is
    ''' consumed here, so it must still be set when this is called.
    ''' </summary>
    Private Sub OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
      If Not DeserializeAtConstruction Then
        SetObjectData(m_Info)
      End If
      OnAfterDeserialization(m_Info)

      m_Info = Nothing
      m_Context = Nothing
      m_Deserializing = False
    End Sub

    Protected Overridable Sub SetObjectData(ByVal info As SerializationInfo)
      DeserializeObject(Me, info)
    End Sub

    Protected Overridable Sub OnAfterDeserialization(ByVal info As SerializationInfo)

    End Sub

    Private Shared Sub SerializeObject(ByVal objectToSerialize As Object, ByVal info As SerializationInfo)
      Dim name As String
      Dim members() As MemberInfo

      ' Each value is stored under the name GetMemberName returns, so DeserializeObject must
      ' resolve the same names to find it again.
      members = SerializableObject.GetSerializableMembers(objectToSerialize.GetType)
      For Each member As MemberInfo In members
        name = GetMemberName(member)
        If member.MemberType = MemberTypes.Field Then
          Dim field As FieldInfo

          field = CType(member, FieldInfo)
          info.AddValue(name, field.GetValue(objectToSerialize))
        ElseIf member.MemberType = MemberTypes.Property Then
          Dim prop As PropertyInfo

          prop = CType(member, PropertyInfo)
          info.AddValue(name, prop.GetValue(objectToSerialize, Nothing))
        End If
      Next
    End Sub

    <SecurityPermission(SecurityAction.Assert, Assertion:=True, SerializationFormatter:=True)> _
    Public Shared Sub DeserializeObject(ByRef obj As Object, ByVal info As SerializationInfo)
      Dim members As New List(Of MemberInfo)
      Dim values As New List(Of Object)

      members.AddRange(SerializableObject.GetSerializableMembers(obj.GetType))

      ' error compatibility handling:
      '   some member serialization have failed, but are no longer here
      '   so we remove them from the list, to avoid GetValue to raise an exception
      '   we do it in backward for to easily remove items
      For i As Integer = members.Count - 1 To 0 Step -1
        ' Walking backwards and inserting at the front keeps values aligned with members. For
        ' members A, B, C where optional B is absent: C gives values [C], B is removed leaving
        ' members [A, C], then A gives values [A, C].
        If members(i).IsDefined(GetType(OptionalFieldAttribute), True) Then
          Try
            values.Insert(0, DeserializeMember(members(i), info))
          Catch serializationEx As SerializationException
            members.RemoveAt(i)
          End Try
        Else
          ' member has already been serialized and is required to exist
          values.Insert(0, DeserializeMember(members(i), info))
        End If
      Next

      ' special case, cannot spoil temp members of value type !
      If TypeOf obj Is ValueType Then
        FormatterServices.PopulateObjectMembers(CType(obj, ValueType), members.ToArray, values.ToArray)
      Else
        FormatterServices.PopulateObjectMembers(obj, members.ToArray, values.ToArray)
      End If
    End Sub

    Private Shared Function DeserializeMember(ByVal member As MemberInfo, ByVal info As SerializationInfo) As Object
      Dim name As String
      Dim value As Object = Nothing

      If member.MemberType = MemberTypes.Field Then
        Dim field As FieldInfo = CType(member, FieldInfo)

        name = GetMemberName(member)
        value = info.GetValue(name, field.FieldType)
      ElseIf member.MemberType = MemberTypes.Property Then
        Dim prop As PropertyInfo = CType(member, PropertyInfo)

        name = GetMemberName(member)
        value = info.GetValue(name, prop.PropertyType)
      End If

      Return value
    End Function

    <SecurityPermission(SecurityAction.Assert, Assertion:=True, SerializationFormatter:=True)> _
    Private Shared Function GetSerializableMembers(ByVal persistableType As Type) As MemberInfo()
      Dim members As New List(Of MemberInfo)

      With members
        For Each member As MemberInfo In FormatterServices.GetSerializableMembers(persistableType)
          If member.MemberType = MemberTypes.Field Then
            Dim field As FieldInfo

            field = CType(member, FieldInfo)
            If field.Name.Contains("$STATIC$") Then
              ' discard field
            ElseIf GetType([Delegate]).IsAssignableFrom(field.FieldType) Then
              ' discard delegate
            Else
              .Add(field)
            End If
          ElseIf member.MemberType = MemberTypes.Property Then
            Dim prop As PropertyInfo

            prop = CType(member, PropertyInfo)
            If GetType([Delegate]).IsAssignableFrom(prop.PropertyType) Then
              ' discard property
            Else
              .Add(prop)
            End If
          End If
        Next
      End With

      Return members.ToArray()
    End Function

    ''' <summary>
    ''' An XmlElementNameAttribute declared directly on the member overrides its name; inherited
    ''' attributes are not consulted. Changing either the member name or the attribute value stops
    ''' earlier data from being found under the new name, unless the member is optional.
    ''' </summary>
    Private Shared Function GetMemberName(ByVal member As MemberInfo) As String
      Dim attributes() As Object

      attributes = member.GetCustomAttributes(GetType(XmlElementNameAttribute), False)
      If attributes.Length > 0 Then
        Return CType(attributes(0), XmlElementNameAttribute).Name
      Else
        Return member.Name
      End If
    End Function

  End Class

End Namespace
