Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Braretix.Shared.Properties

Namespace Asn
    ''' <summary>
    ''' Represents information about a BACnet member to be encoded or decoded in ASN.1 format.
    ''' </summary>
    Public Class AsnMemberInfo

#Region "Fields"

        ''' <summary>
        ''' The member's reflection information.
        ''' </summary>   
        Private m_ReflectionMember As MemberInfo

        ''' <summary>
        ''' The member's order number.
        ''' </summary>   
        Private m_Order As Integer

        ''' <summary>
        ''' The member's tag number.
        ''' </summary>   
        Private m_TagNumber As Integer

        ''' <summary>
        ''' The member's array size.
        ''' </summary>   
        Private m_ArraySize As Integer = -1

        ''' <summary>
        ''' The member's data type.
        ''' </summary>   
        Private m_DataType As AsnMemberDataType

        ''' <summary>
        ''' The member's type.
        ''' </summary>   
        Private m_MemberType As Type

        ''' <summary>
        ''' Whether the member is marked as sequence of.
        ''' </summary>   
        Private m_IsSequenceOf As Boolean

        ''' <summary>
        ''' Whether the member is optional.
        ''' </summary>   
        Private m_IsOptional As Boolean

        ''' <summary>
        ''' The member's primitive type.
        ''' </summary>   
        Private m_PrimitiveDataType As AsnPrimitiveType = AsnPrimitiveType.NotDefined

        ''' <summary>
        ''' Determines if the member is encoded as a context specific tag.
        ''' </summary>
        Private m_IsContextSpecificTagNumber As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the member's reflection information.
        ''' </summary>    
        Public ReadOnly Property ReflectionMember() As MemberInfo
            Get
                Return m_ReflectionMember
            End Get
        End Property

        ''' <summary>
        ''' Gets the member's tag number. If the member doesn't have a specified tag number, the method <b>IsContextSpecificTagNumber</b> should be called and return <b>False</b>.
        ''' </summary>    
        Public ReadOnly Property TagNumber() As Integer
            Get
                Return m_TagNumber
            End Get
        End Property

        ''' <summary>
        ''' Gets the member's order number. If the member doesn't have a specified order number, the method <b>IsContextSpecificTagNumber</b> should be called and return <b>True</b>.
        ''' </summary>    
        Public ReadOnly Property Order() As Integer
            Get
                Return m_Order
            End Get
        End Property

        ''' <summary>
        ''' Gets the member's data type.
        ''' </summary>    
        Public ReadOnly Property DataType() As AsnMemberDataType
            Get
                Return m_DataType
            End Get
        End Property

        ''' <summary>
        ''' Gets the member's type.
        ''' </summary>    
        Public ReadOnly Property MemberType() As Type
            Get
                Return m_MemberType
            End Get
        End Property

        ''' <summary>
        ''' Gets the member's target type.
        ''' </summary>    
        Public ReadOnly Property TargetMemberType() As Type
            Get
                ' Looks through GenericBacnetProperty and then ObjectPropertyCollection to reach
                ' the element type. For example, GenericBacnetProperty(Of
                ' ObjectPropertyCollection(Of Foo)) gives Foo. GetMemberType keeps a generic type
                ' whole only when it derives from BacnetProperty, so that is the only way a
                ' wrapper reaches this check.
                If MemberType.IsGenericType AndAlso MemberType.GetGenericTypeDefinition() Is GetType(GenericBacnetProperty(Of )) Then
                    Dim targetType As Type = MemberType.GetGenericArguments()(0)
                    If targetType.IsGenericType AndAlso targetType.GetGenericTypeDefinition() Is GetType(ObjectPropertyCollection(Of )) Then
                        Return targetType.GetGenericArguments()(0)
                    Else
                        Return targetType
                    End If
                Else
                    Return MemberType
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gets the member's primitive type.
        ''' </summary>    
        Public ReadOnly Property PrimitiveDataType() As AsnPrimitiveType
            Get
                Return m_PrimitiveDataType
            End Get
        End Property

        ''' <summary>
        ''' Determines if the member is an array.
        ''' </summary>        
        Public ReadOnly Property IsArray() As Boolean
            Get
                ' -1 is the "no AsnArray attribute" sentinel, so an array size of 0 still counts
                ' as an array.
                Return (m_ArraySize >= 0)
            End Get
        End Property

        ''' <summary>
        ''' Gets the array size.
        ''' </summary>        
        Public ReadOnly Property ArraySize() As Integer
            Get
                Return m_ArraySize
            End Get
        End Property

        ''' <summary>
        ''' Determines if the member is encoded as a context specific tag number.
        ''' </summary>        
        Public ReadOnly Property IsContextSpecificTagNumber() As Boolean
            Get
                Return m_IsContextSpecificTagNumber
            End Get
        End Property

        ''' <summary>
        ''' Determines if the member is a sequence of.
        ''' </summary>        
        Public ReadOnly Property IsSequenceOf() As Boolean
            Get
                Return m_IsSequenceOf
            End Get
        End Property

        ''' <summary>
        ''' Determines if the member can be encoded as a single tag or not.
        ''' </summary>    
        Public ReadOnly Property IsConstructed() As Boolean
            Get
                ' Arrays and sequence-of members always need opening and closing tags, whatever
                ' their data type.
                If Me.IsSequenceOf() OrElse Me.IsArray Then
                    Return True
                Else
                    Select Case Me.m_DataType

                        ' These kinds write their value or their children straight into the
                        ' parent, with no enclosing tag of their own.
                        Case AsnMemberDataType.Primitive,
                             AsnMemberDataType.SequenceInline,
                             AsnMemberDataType.ChoiceInline,
                             AsnMemberDataType.SingleMemberWrapper

                            Return False

                        Case Else

                            Return True

                    End Select

                End If
            End Get
        End Property

        ''' <summary>
        ''' Determines if the member is optional.
        ''' </summary>    
        Public ReadOnly Property IsOptional() As Boolean
            Get
                Return m_IsOptional
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Ctor
        ''' </summary>
        Private Sub New()
            'This constructor is used in order to return a root object made of children tags so we don't have to add an artificial member
            'for no reason. The other members input is just ignored.
        End Sub

        ''' <summary>
        ''' Ctor
        ''' </summary>
        Public Sub New(ByVal member As MemberInfo)
            ' The steps run in order. MemberType must be set before the Is* checks, and the tag
            ' number before the order. The array size must be known before the inline decision
            ' below, because it reads IsArray.
            Me.m_ReflectionMember = member
            Me.m_MemberType = Me.GetMemberType()
            Me.m_TagNumber = GetTagNumber()

            ' Without a tag number, the order comes from AsnMemberOrder (-1 when that is absent)
            ' and the member is application tagged. With a tag number, the tag doubles as the
            ' order, so members sort by tag.
            If Me.m_TagNumber = -1 Then
                Me.m_Order = Me.GetOrderNumber()
                Me.m_IsContextSpecificTagNumber = False
            Else
                Me.m_Order = Me.m_TagNumber
                Me.m_IsContextSpecificTagNumber = True
            End If

            Me.m_ArraySize = Me.GetArraySize()

            ' The checks have a fixed precedence: primitive, then single member wrapper, then
            ' sequence, then choice. A type with none of these markers falls back to Sequence.
            If Me.IsPrimitive Then

                Me.m_DataType = AsnMemberDataType.Primitive
                ' Passing Nothing makes an Object typed member resolve to AnyType.
                ' GetPrimitiveType treats that as unresolved and decides again from each value.
                Me.m_PrimitiveDataType = Me.GetPrimitiveType(Nothing)

            ElseIf Me.IsSingleMemberWrapper Then

                Me.m_DataType = AsnMemberDataType.SingleMemberWrapper

            ElseIf Me.IsSequence() Then

                Me.m_DataType = AsnMemberDataType.Sequence

            ElseIf Me.IsChoice Then
                Me.m_DataType = AsnMemberDataType.Choice

            Else
                Me.m_DataType = AsnMemberDataType.Sequence
            End If

            ' Sequence-of comes from the member's attribute, not from its type, so it can combine
            ' with any data type.
            If Me.IsMemberSequenceOf Then
                Me.m_IsSequenceOf = True
            End If

            'If the member is a sequence and its membershiptag isn't specified or if its member is a choice but isn't encoded in an array, set the ASN type to inline.
            If Me.m_DataType = AsnMemberDataType.Sequence AndAlso Me.m_TagNumber = -1 AndAlso Not Me.IsArray AndAlso Not Me.IsSequenceOf Then
                Me.m_DataType = AsnMemberDataType.SequenceInline
            ElseIf Me.m_DataType = AsnMemberDataType.Choice AndAlso Me.m_TagNumber = -1 AndAlso Not Me.IsArray AndAlso Not Me.IsSequenceOf Then
                Me.m_DataType = AsnMemberDataType.ChoiceInline
            End If

            ' Optional is read from the member itself, with inherited attributes included.
            If Me.ReflectionMember.IsDefined(GetType(AsnOptionalAttribute), True) Then
                Me.m_IsOptional = True
            End If
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Gets whether the member is a primitive.
        ''' </summary>
        ''' <returns><b>True</b> when the member is a primitive, <b>False</b> otherwise.</returns>    
        Private Function IsPrimitive() As Boolean

            ' AsnMapToPrimitive overrides type based detection, so even a class type is then
            ' treated as primitive.
            If Me.ReflectionMember.IsDefined(GetType(AsnMapToPrimitiveAttribute), True) Then
                Return True
            Else
                Dim memberType As Type = Me.GetMemberType()

                ' Only one GenericBacnetProperty layer is looked through. A collection inside it
                ' is not unwrapped, so such a member is not primitive.
                If memberType.IsGenericType AndAlso memberType.GetGenericTypeDefinition() Is GetType(GenericBacnetProperty(Of )) Then
                    memberType = memberType.GetGenericArguments()(0)
                End If

                ' This list must stay in step with the Select in GetPrimitiveType. A type accepted
                ' here but missing there would get NotDefined.
                Select Case True
                    Case memberType.IsEnum
                        Return True
                    Case memberType Is GetType(Byte())
                        Return True
                    Case memberType Is GetType(ObjectIdentifier)
                        Return True
                    ' Object is accepted here, and its concrete ASN type is picked per value in
                    ' GetPrimitiveType.
                    Case memberType Is GetType(Object)
                        Return True
                    Case memberType Is GetType(Boolean)
                        Return True
                    Case memberType Is GetType(Short),
                         memberType Is GetType(Integer),
                         memberType Is GetType(Long),
                         memberType Is GetType(SByte)
                        Return True
                    Case memberType Is GetType(UShort),
                         memberType Is GetType(UInteger),
                         memberType Is GetType(ULong),
                         memberType Is GetType(Byte)
                        Return True
                    Case memberType Is GetType(String)
                        Return True
                    Case memberType Is GetType(DateInfo)
                        Return True
                    Case memberType Is GetType(TimeInfo)
                        Return True
                    Case memberType Is GetType(Single)
                        Return True
                    Case memberType Is GetType(Double)
                        Return True
                    Case memberType.IsGenericType AndAlso memberType.GetGenericTypeDefinition() Is GetType(BitString(Of ))
                        Return True
                    Case Else
                        Return False
                End Select
            End If

        End Function


        ''' <summary>
        ''' Gets whether the member is marked as a single member wrapper.
        ''' </summary>
        ''' <returns><b>True</b> when the member is marked as a single member wrapper, <b>False</b> otherwise.</returns>
        Private Function IsSingleMemberWrapper() As Boolean
            ' IsSequence and IsChoice unwrap the same way. Attributes are looked up on the element
            ' type, so a collection is classified by what it holds.
            If Me.MemberType.IsGenericType AndAlso Me.MemberType.GetGenericTypeDefinition() Is GetType(GenericBacnetProperty(Of )) Then
                Dim memberType As Type = Me.MemberType.GetGenericArguments()(0)

                If memberType.IsGenericType AndAlso memberType.GetGenericTypeDefinition() Is GetType(ObjectPropertyCollection(Of )) Then
                    memberType = memberType.GetGenericArguments()(0)
                End If

                Return memberType.IsDefined(GetType(AsnSingleMemberWrapperAttribute), True)
            Else
                Return Me.GetMemberType().IsDefined(GetType(AsnSingleMemberWrapperAttribute), True)
            End If
        End Function

        ''' <summary>
        ''' Gets whether the member type is marked as a sequence.
        ''' </summary>
        ''' <returns><b>True</b> when the member is marked as a sequence, <b>False</b> otherwise.</returns>
        Private Function IsSequence() As Boolean
            If Me.MemberType.IsGenericType AndAlso Me.MemberType.GetGenericTypeDefinition() Is GetType(GenericBacnetProperty(Of )) Then
                Dim memberType As Type = Me.MemberType.GetGenericArguments()(0)

                If memberType.IsGenericType AndAlso memberType.GetGenericTypeDefinition() Is GetType(ObjectPropertyCollection(Of )) Then
                    memberType = memberType.GetGenericArguments()(0)
                End If

                Return memberType.IsDefined(GetType(AsnSequenceAttribute), True)
            Else
                Return Me.GetMemberType().IsDefined(GetType(AsnSequenceAttribute), True)
            End If

        End Function

        ''' <summary>
        ''' Gets whether the member is marked as a sequence of.
        ''' </summary>
        ''' <returns><b>True</b> when the member is marked as a sequence of, <b>False</b> otherwise.</returns>
        Private Function IsMemberSequenceOf() As Boolean
            Return Me.ReflectionMember.IsDefined(GetType(AsnSequenceOfAttribute), True)
        End Function

        ''' <summary>
        ''' Gets whether the member type is marked as a choice.
        ''' </summary>
        ''' <returns><b>True</b> when the member is marked as a choice, <b>False</b> otherwise.</returns>
        Private Function IsChoice() As Boolean
            If Me.MemberType.IsGenericType AndAlso Me.MemberType.GetGenericTypeDefinition() Is GetType(GenericBacnetProperty(Of )) Then
                Dim memberType As Type = Me.MemberType.GetGenericArguments()(0)

                If memberType.IsGenericType AndAlso memberType.GetGenericTypeDefinition() Is GetType(ObjectPropertyCollection(Of )) Then
                    memberType = memberType.GetGenericArguments()(0)
                End If

                Return memberType.IsDefined(GetType(AsnChoiceAttribute), True)
            Else
                Return Me.GetMemberType().IsDefined(GetType(AsnChoiceAttribute), True)
            End If
        End Function

        ''' <summary>
        ''' Gets the member's type.
        ''' </summary>
        ''' <returns>The member type.</returns>    
        Private Function GetMemberType() As Type
            Dim memberType As Type

            ' Only properties and fields are expected here. Any other MemberInfo fails the cast to
            ' FieldInfo.
            If TypeOf (Me.ReflectionMember) Is PropertyInfo Then
                memberType = CType(Me.ReflectionMember, PropertyInfo).PropertyType
            Else
                memberType = CType(Me.ReflectionMember, FieldInfo).FieldType
            End If

            'If the member type is a generic type and if it is not derived from BacnetProperty, keep only the 
            'generic parameter type. We do not care if it is a list, a BacnetProperty or anything else.
            If memberType.IsGenericType AndAlso Not memberType.IsSubclassOf(GetType(BacnetProperty)) Then
                ' Only single-argument generics collapse. For example, List(Of Foo) becomes Foo,
                ' while a two-argument generic stays whole.
                Dim types() As Type = memberType.GetGenericArguments()

                If types.Length = 1 Then
                    memberType = types(0)
                End If

            End If

            Return memberType
        End Function

        ''' <summary>
        ''' Gets the member's tag number.
        ''' </summary>
        ''' <returns>The member's tag number.</returns>    
        Private Function GetTagNumber() As Integer
            ' Only the first attribute is read, including inherited ones. -1 is the "no tag"
            ' sentinel that the constructor tests.
            Dim attributeList() As Object = Me.ReflectionMember.GetCustomAttributes(GetType(AsnTagNumberAttribute), True)

            If attributeList.Length > 0 Then
                Return (CType(attributeList(0), AsnTagNumberAttribute)).TagNumber
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Gets the member's order number.
        ''' </summary>
        ''' <returns>The member's order number.</returns>    
        Private Function GetOrderNumber() As Integer
            Dim attributeList() As Object = Me.ReflectionMember.GetCustomAttributes(GetType(AsnMemberOrderAttribute), True)

            If attributeList.Length > 0 Then
                Return (CType(attributeList(0), AsnMemberOrderAttribute)).Order
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Gets the member's array size.
        ''' </summary>
        ''' <returns>The member's array size or -1 if the member is not an array member.</returns>    
        Private Function GetArraySize() As Integer
            Dim attributeList() As Object = Me.ReflectionMember.GetCustomAttributes(GetType(AsnArrayAttribute), True)

            If attributeList.Length > 0 Then
                Return (CType(attributeList(0), AsnArrayAttribute)).Size
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Gets the member's primitive type.
        ''' </summary>
        ''' <returns>The member's primitive type.</returns>    
        Public Function GetPrimitiveType(ByVal value As Object) As AsnPrimitiveType

            ' Precedence is the attribute mapping first, then the cached type. The cached type is
            ' skipped when it is AnyType or NotDefined, so Object members are resolved again for
            ' every value. During construction the cache is still NotDefined, so this falls
            ' through.
            If Me.ReflectionMember.IsDefined(GetType(AsnMapToPrimitiveAttribute), True) Then
                Dim attribute As AsnMapToPrimitiveAttribute = CType(Me.ReflectionMember.GetCustomAttributes(GetType(AsnMapToPrimitiveAttribute), True)(0), AsnMapToPrimitiveAttribute)
                Return attribute.PrimitiveType
            ElseIf Me.m_PrimitiveDataType <> AsnPrimitiveType.AnyType AndAlso Me.m_PrimitiveDataType <> AsnPrimitiveType.NotDefined Then
                Return Me.m_PrimitiveDataType
            Else
                Dim memberType As Type = Me.GetMemberType()

                If memberType.IsGenericType AndAlso memberType.GetGenericTypeDefinition() Is GetType(GenericBacnetProperty(Of )) Then
                    memberType = memberType.GetGenericArguments()(0)
                End If

                Select Case True
                    Case memberType.IsEnum
                        Return AsnPrimitiveType.Enumerated
                    Case memberType Is GetType(Byte())
                        Return AsnPrimitiveType.OctetString
                    Case memberType Is GetType(Object)
                        ' A null value on an Object member gives AnyType, and the caller has to
                        ' handle it.
                        If value IsNot Nothing Then
                            Return AsnUtils.GetValueAsnPrimitiveType(value)
                        Else
                            Return AsnPrimitiveType.AnyType
                        End If
                    Case memberType Is GetType(ObjectIdentifier)
                        Return AsnPrimitiveType.ObjectIdentifier
                    Case memberType Is GetType(Boolean)
                        Return AsnPrimitiveType.Boolean
                    Case memberType Is GetType(Short),
                         memberType Is GetType(Integer),
                         memberType Is GetType(Long),
                         memberType Is GetType(SByte)
                        Return AsnPrimitiveType.SignedInteger
                    Case memberType Is GetType(UShort),
                         memberType Is GetType(UInteger),
                         memberType Is GetType(ULong),
                         memberType Is GetType(Byte)
                        Return AsnPrimitiveType.UnsignedInteger
                    Case memberType Is GetType(String)
                        Return AsnPrimitiveType.CharacterString
                    Case memberType Is GetType(DateInfo)
                        Return AsnPrimitiveType.Date
                    Case memberType Is GetType(TimeInfo)
                        Return AsnPrimitiveType.Time
                    Case memberType Is GetType(Single)
                        Return AsnPrimitiveType.Real
                    Case memberType Is GetType(Double)
                        Return AsnPrimitiveType.Double
                    Case memberType.IsGenericType AndAlso memberType.GetGenericTypeDefinition() Is GetType(BitString(Of ))
                        Return AsnPrimitiveType.BitString
                    Case Else
                        Return AsnPrimitiveType.NotDefined
                End Select
            End If
        End Function

        ''' <summary>
        ''' Gets the member's value
        ''' </summary>
        ''' <param name="obj">The object to get the value from.</param>    
        ''' <param name="autoCreate">Determines whether an underlying BacnetProperty needs to be automatically created.</param>    
        ''' <returns>The member value</returns>    
        Public Function GetMemberValue(ByVal obj As Object, ByVal autoCreate As Boolean) As Object
            ' The public overload always unwraps BacnetProperty holders.
            Return Me.GetMemberValue(obj, True, autoCreate)
        End Function

        ''' <summary>
        ''' Gets the member's value
        ''' </summary>
        ''' <param name="obj">The object to get the value from.</param>    
        ''' <param name="unwrapPropertyHolder">Determines whether the value must be unwrapped from its BacnetProperty holder, if any.</param>    
        ''' <param name="autoCreate">Determines whether an underlying BacnetProperty needs to be automatically created.</param>    
        ''' <returns>The member value</returns>    
        Private Function GetMemberValue(ByVal obj As Object, ByVal unwrapPropertyHolder As Boolean, ByVal autoCreate As Boolean) As Object
            Dim value As Object

            If TypeOf (Me.ReflectionMember) Is PropertyInfo Then
                value = CType(Me.ReflectionMember, PropertyInfo).GetValue(obj, Nothing)
            Else
                value = CType(Me.ReflectionMember, FieldInfo).GetValue(obj)
            End If

            ' When the holder is null and autoCreate is set, the holder is marked non-null and
            ' filled with a new ValueType instance. This changes obj. ValueType needs a
            ' parameterless constructor for Activator. Without autoCreate the result is Nothing.
            If unwrapPropertyHolder AndAlso TypeOf (value) Is BacnetProperty Then
                Dim bacnetProperty As BacnetProperty = CType(value, BacnetProperty)

                If bacnetProperty.IsNull Then
                    If autoCreate Then
                        bacnetProperty.IsNull = False
                        bacnetProperty.Value = Activator.CreateInstance(bacnetProperty.ValueType)
                        Return bacnetProperty.Value
                    Else
                        Return Nothing
                    End If
                Else
                    Return bacnetProperty.Value
                End If
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' Sets the member's value.
        ''' </summary>                      
        ''' <param name="obj">The object to set the value of.</param>    
        ''' <param name="value">The value to set.</param>    
        Public Sub SetMemberValue(ByVal obj As Object, ByVal value As Object)
            ' The value is written into the existing holder, which is never replaced, so the
            ' holder on obj must not be Nothing. Writing Nothing leaves the holder marked null.
            If Me.MemberType.IsSubclassOf(GetType(BacnetProperty)) Then
                Dim bacnetProperty As BacnetProperty = CType(Me.GetMemberValue(obj, False, False), BacnetProperty)
                bacnetProperty.FastSetValue(value)
                bacnetProperty.IsNull = (value Is Nothing)
            ElseIf TypeOf (Me.ReflectionMember) Is PropertyInfo Then
                CType(Me.ReflectionMember, PropertyInfo).SetValue(obj, value, Nothing)
            Else
                CType(Me.ReflectionMember, FieldInfo).SetValue(obj, value)
            End If
        End Sub

        ''' <summary>
        ''' Gets the root member for the specified object to decode.
        ''' </summary>
        ''' <param name="objectToDecode">The object to get the root member for.</param>    
        Public Shared Function GetRootMember(ByVal objectToDecode As Object) As AsnMemberInfo
            ' The root member has no reflection member. Its tag and order stay 0 and its array
            ' size stays -1. GetPrimitiveType, GetMemberValue and SetMemberValue all dereference
            ' ReflectionMember, so they fail on it.
            Dim rootMember As New AsnMemberInfo()

            rootMember.m_DataType = AsnUtils.GetObjectAsnDataType(objectToDecode)
            rootMember.m_IsContextSpecificTagNumber = False

            ' With a null object, MemberType stays Nothing and TargetMemberType then throws.
            If objectToDecode IsNot Nothing Then
                rootMember.m_MemberType = objectToDecode.GetType()
            End If

            Return rootMember
        End Function

        ''' <summary>
        ''' Creates an instance of the member. If the member's type is a constructed type, an instance of the underlying type is created.
        ''' </summary>
        ''' <returns>An instance of the member.</returns>    
        Public Function CreateInstance() As Object
            ' TargetMemberType must have a parameterless constructor.
            Return Activator.CreateInstance(Me.TargetMemberType)
        End Function

#End Region

    End Class
End Namespace
