' Represents a named member of an owner object and the attributes that go with it. Attributes are
' built on first access from the repository's attributes for the member of that name on the
' owner's runtime type. Run-time changes go into the same collection. Every attribute method
' delegates to Attributes, so the first call of any of them builds the collection. Changes
' reported by the collection are wrapped in MemberAttributesChangedEventArgs and passed through
' the overridable OnAttributesChanged to the AttributesChanged event.
Namespace Properties
  ''' <summary>
  ''' A named member of an owner object (a property object). Its attributes are the attributes of
  ''' the owner's CLR member of the same name, plus the ones added at run time; any change is
  ''' reported through <see cref="OnAttributesChanged"/> and the AttributesChanged event.
  ''' </summary>
  Public MustInherit Class ObjectMember
    Implements IOwnedObject

#Region " Fields "

    ''' <summary>
    ''' The owner may be Nothing. Then there is no reflection member and the attribute collection
    ''' starts empty.
    ''' </summary>
    Private m_Owner As Object
    Private m_Name As String

    ''' <summary>
    ''' Stays Nothing until Attributes is first read.
    ''' </summary>
    Private m_Attributes As DynamicAttributeCollection

#End Region

#Region " Construction "

    ''' <summary>
    ''' Protected, so only derived classes create members.
    ''' </summary>
    Protected Sub New(ByVal owner As Object, ByVal name As String)
      m_Owner = owner
      m_Name = name
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property Owner As Object Implements IOwnedObject.Owner
      Get
        Return m_Owner
      End Get
    End Property

    Public Overridable ReadOnly Property Name As String
      Get
        Return m_Name
      End Get
    End Property

    ''' <summary>
    ''' The DisplayNameAttribute text, else the name.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayName As String
      Get
        ' Inherited attributes count too. With no attribute and Name "Width", the result is
        ' "Width".
        Dim attr As System.ComponentModel.DisplayNameAttribute = GetAttribute(Of System.ComponentModel.DisplayNameAttribute)(True)
        Return If(attr Is Nothing, Name, attr.DisplayName)
      End Get
    End Property

    ''' <summary>
    ''' The owner's CLR member of the same name, or Nothing.
    ''' </summary>
    Public ReadOnly Property DeclaringReflectionMember As System.Reflection.MemberInfo
      Get
        If m_Owner Is Nothing Then Return Nothing
        ' The lookup uses the owner's runtime type, not a declared type, and is repeated on each
        ' read.
        Dim memberInfo As DynamicMemberInfo = DynamicObjectTypeRepository.GetObjectMemberInfo(m_Owner.GetType(), m_Name)
        Return If(memberInfo Is Nothing, Nothing, memberInfo.ReflectionMember)
      End Get
    End Property

    ''' <summary>
    ''' Built on first use from the owner type's member attributes.
    ''' </summary>
    Public ReadOnly Property Attributes As DynamicAttributeCollection
      Get
        If m_Attributes Is Nothing Then
          ' Reflected attributes are read only once, so a later SetName does not reload them.
          Dim staticAttributes As List(Of Attribute) = If(m_Owner Is Nothing, New List(Of Attribute), DynamicObjectTypeRepository.GetObjectMemberAttributes(m_Owner.GetType(), m_Name))
          m_Attributes = New DynamicAttributeCollection(Nothing, staticAttributes)
          ' The collection is built once, so the handler is attached only once.
          AddHandler m_Attributes.AttributesChanged, AddressOf OnDynamicAttributesChanged
        End If
        Return m_Attributes
      End Get
    End Property

#End Region

#Region " Events "

    Public Event AttributesChanged(ByVal sender As Object, ByVal e As MemberAttributesChangedEventArgs)

    Private Sub OnDynamicAttributesChanged(ByVal sender As Object, ByVal e As DynamicAttributesChangedEventArgs)
      ' Listeners receive this member as the source, not the attribute collection.
      OnAttributesChanged(New MemberAttributesChangedEventArgs(Me, e.AddedAttributes, e.RemovedAttributes))
    End Sub

    ''' <summary>
    ''' An override that does not call the base method stops the AttributesChanged event.
    ''' </summary>
    Protected Overridable Sub OnAttributesChanged(ByVal e As MemberAttributesChangedEventArgs)
      RaiseEvent AttributesChanged(Me, e)
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' The new name affects Name and later DeclaringReflectionMember lookups. An attribute
    ''' collection already built keeps the attributes of the old name.
    ''' </summary>
    Protected Sub SetName(ByVal name As String)
      m_Name = name
    End Sub

    ''' <summary>
    ''' Like every attribute method below, this goes through Attributes, so calling it builds the
    ''' collection if needed.
    ''' </summary>
    Public Function HasAttribute(ByVal attributeType As Type) As Boolean
      Return Attributes.HasAttribute(attributeType)
    End Function

    Public Function HasAttribute(ByVal attributeType As Type, ByVal inherit As Boolean) As Boolean
      Return Attributes.HasAttribute(attributeType, inherit)
    End Function

    Public Function HasAttribute(ByVal attributeType As Type, ByVal inherit As Boolean, ByVal checkBooleanAttributeValue As Boolean) As Boolean
      Return Attributes.HasAttribute(attributeType, inherit, checkBooleanAttributeValue)
    End Function

    Public Function HasAttribute(Of T)() As Boolean
      Return Attributes.HasAttribute(Of T)()
    End Function

    Public Function HasAttribute(Of T)(ByVal inherit As Boolean, ByVal checkBooleanAttributeValue As Boolean) As Boolean
      Return Attributes.HasAttribute(Of T)(inherit, checkBooleanAttributeValue)
    End Function

    Public Function GetAttribute(ByVal attributeType As Type) As Attribute
      Return Attributes.GetAttribute(attributeType)
    End Function

    Public Function GetAttribute(ByVal attributeType As Type, ByVal inherit As Boolean) As Attribute
      Return Attributes.GetAttribute(attributeType, inherit)
    End Function

    Public Function GetAttribute(Of T)() As T
      Return Attributes.GetAttribute(Of T)()
    End Function

    Public Function GetAttribute(Of T)(ByVal inherit As Boolean) As T
      Return Attributes.GetAttribute(Of T)(inherit)
    End Function

    Public Function GetAttributes(ByVal attributeType As Type, ByVal inherit As Boolean) As List(Of Attribute)
      Return Attributes.GetAttributes(attributeType, inherit)
    End Function

    Public Function GetAttributes(Of T)(ByVal inherit As Boolean) As List(Of T)
      Return Attributes.GetAttributes(Of T)(inherit)
    End Function

    ''' <summary>
    ''' Run-time attributes join the same collection as the reflected ones and are read back through
    ''' the same lookups.
    ''' </summary>
    Public Sub AddAttribute(ByVal attr As Attribute)
      Attributes.AddAttribute(attr)
    End Sub

    Public Sub AddAttribute(ByVal attr As Attribute, ByVal overwrite As Boolean)
      Attributes.AddAttribute(attr, overwrite)
    End Sub

    Public Sub AddAttributes(ByVal attrs As IEnumerable(Of Attribute))
      Attributes.AddAttributes(attrs)
    End Sub

    Public Sub RemoveAttribute(ByVal attr As Attribute)
      Attributes.RemoveAttribute(attr)
    End Sub

    Public Sub RemoveAttribute(ByVal attributeType As Type)
      Attributes.RemoveAttribute(attributeType)
    End Sub

    Public Sub RemoveAttribute(Of T)()
      Attributes.RemoveAttribute(Of T)()
    End Sub

    Public Sub ChangeAttributes(ByVal changes As AttributeChangeCollection)
      Attributes.ChangeAttributes(changes)
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' A plain list that adds no behaviour of its own.
  ''' </summary>
  Public Class ObjectMemberCollection
    Inherits List(Of ObjectMember)
  End Class
End Namespace
