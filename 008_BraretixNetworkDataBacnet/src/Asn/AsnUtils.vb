Imports System.Reflection

Namespace Asn

    ''' <summary>
    ''' Maps .NET types to ASN.1 primitive kinds and back, and caches the member layout of the
    ''' types the encoder and decoder walk.
    ''' </summary>
    Public NotInheritable Class AsnUtils

#Region "Constants"

        ''' <summary>
        ''' BACnet dates hold the year as an offset from 1900 (20.2.12).
        ''' </summary>
        Public Const AsnBaseYear As Integer = 1900

#End Region

#Region "Fields"

        Private Shared ReadOnly m_TypeInfos As New Dictionary(Of Type, AsnTypeInfo)()

#End Region

#Region "Constructor"

        Private Sub New()
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Gets the member layout of a type, built once and then kept.
        ''' </summary>
        Public Shared Function GetTypeInfo(ByVal objectType As Type) As AsnTypeInfo
            SyncLock m_TypeInfos
                Dim typeInfo As AsnTypeInfo = Nothing

                If Not m_TypeInfos.TryGetValue(objectType, typeInfo) Then
                    typeInfo = New AsnTypeInfo(objectType)
                    m_TypeInfos.Add(objectType, typeInfo)
                End If

                Return typeInfo
            End SyncLock
        End Function

        ''' <summary>
        ''' Gets the primitive kind a value of the given type is encoded as, NotDefined when the
        ''' type is constructed, and AnyType for Object.
        ''' </summary>
        Public Shared Function GetAsnPrimitiveType(ByVal systemType As Type) As AsnPrimitiveType
            Select Case True
                Case systemType Is Nothing
                    Return AsnPrimitiveType.NotDefined
                Case systemType.IsEnum
                    Return AsnPrimitiveType.Enumerated
                Case systemType Is GetType(Object)
                    Return AsnPrimitiveType.AnyType
                Case systemType Is GetType(Byte())
                    Return AsnPrimitiveType.OctetString
                Case systemType Is GetType(ObjectIdentifier)
                    Return AsnPrimitiveType.ObjectIdentifier
                Case systemType Is GetType(Boolean)
                    Return AsnPrimitiveType.Boolean
                Case systemType Is GetType(Short),
                     systemType Is GetType(Integer),
                     systemType Is GetType(Long),
                     systemType Is GetType(SByte)
                    Return AsnPrimitiveType.SignedInteger
                Case systemType Is GetType(UShort),
                     systemType Is GetType(UInteger),
                     systemType Is GetType(ULong),
                     systemType Is GetType(Byte)
                    Return AsnPrimitiveType.UnsignedInteger
                Case systemType Is GetType(String)
                    Return AsnPrimitiveType.CharacterString
                Case systemType Is GetType(DateInfo)
                    Return AsnPrimitiveType.Date
                Case systemType Is GetType(TimeInfo)
                    Return AsnPrimitiveType.Time
                Case systemType Is GetType(Single)
                    Return AsnPrimitiveType.Real
                Case systemType Is GetType(Double)
                    Return AsnPrimitiveType.Double
                Case systemType.IsGenericType AndAlso systemType.GetGenericTypeDefinition() Is GetType(BitString(Of ))
                    Return AsnPrimitiveType.BitString
                Case Else
                    Return AsnPrimitiveType.NotDefined
            End Select
        End Function

        ''' <summary>
        ''' Gets the primitive kind of a value from its runtime type; Nothing is Null.
        ''' </summary>
        Public Shared Function GetValueAsnPrimitiveType(ByVal value As Object) As AsnPrimitiveType
            If value Is Nothing Then
                Return AsnPrimitiveType.Null
            End If

            Return GetAsnPrimitiveType(value.GetType())
        End Function

        ''' <summary>
        ''' Gets the .NET type an application tagged value of the given kind decodes to.
        ''' </summary>
        Public Shared Function GetSystemTypeFromPrimitiveType(ByVal primitiveType As AsnPrimitiveType) As Type
            Select Case primitiveType
                Case AsnPrimitiveType.Boolean
                    Return GetType(Boolean)
                Case AsnPrimitiveType.UnsignedInteger, AsnPrimitiveType.Enumerated
                    Return GetType(UInteger)
                Case AsnPrimitiveType.SignedInteger
                    Return GetType(Integer)
                Case AsnPrimitiveType.Real
                    Return GetType(Single)
                Case AsnPrimitiveType.Double
                    Return GetType(Double)
                Case AsnPrimitiveType.OctetString
                    Return GetType(Byte())
                Case AsnPrimitiveType.CharacterString
                    Return GetType(String)
                Case AsnPrimitiveType.BitString
                    Return GetType(BitString(Of Integer))
                Case AsnPrimitiveType.Date
                    Return GetType(DateInfo)
                Case AsnPrimitiveType.Time
                    Return GetType(TimeInfo)
                Case AsnPrimitiveType.ObjectIdentifier
                    Return GetType(ObjectIdentifier)
                Case Else
                    Return GetType(Object)
            End Select
        End Function

        ''' <summary>
        ''' Gets how an object is encoded at the root: as a primitive, a choice, a single member
        ''' wrapper or a sequence. Only a wrapper of an untagged list stands for its list at the
        ''' root (WeekSchedule: the seven days one after another); a wrapper of a primitive or of
        ''' a tagged member is read and written as a sequence of that one member.
        ''' </summary>
        Public Shared Function GetObjectAsnDataType(ByVal value As Object) As AsnMemberDataType
            If value Is Nothing OrElse GetAsnPrimitiveType(value.GetType()) <> AsnPrimitiveType.NotDefined Then
                Return AsnMemberDataType.Primitive
            ElseIf value.GetType().IsDefined(GetType(AsnChoiceAttribute), True) Then
                Return AsnMemberDataType.Choice
            ElseIf value.GetType().IsDefined(GetType(AsnSingleMemberWrapperAttribute), True) AndAlso IsUntaggedList(GetTypeInfo(value.GetType()).Members(0)) Then
                Return AsnMemberDataType.SingleMemberWrapper
            Else
                Return AsnMemberDataType.Sequence
            End If
        End Function

        Private Shared Function IsUntaggedList(ByVal member As AsnMemberInfo) As Boolean
            Return (member.IsArray OrElse member.IsSequenceOf) AndAlso Not member.IsContextSpecificTagNumber
        End Function

        ''' <summary>
        ''' Gives the value read for a property. The value is decoded again from the source bytes as
        ''' the type the reference asks for (CustomTypeForDecoding), else, for a whole property, as
        ''' the constructed type its identifier maps to (AsnMapToComplexType) or the value type of
        ''' its primitive mapping (a bit string of a flags enum); any other value is returned as the
        ''' AnyValue decoded it.
        ''' </summary>
        Public Shared Function DecodeAnyValue(ByVal reference As ObjectPropertyReference, ByVal value As AnyValue) As Object
            If value Is Nothing Then
                Return Nothing
            End If

            Dim decodeType As Type = reference.CustomTypeForDecoding

            ' An array index reads one element (or the count at index 0), not the whole property.
            Dim field As FieldInfo = GetType(PropertyIdentifier).GetField(reference.PropertyIdentifier.ToString())
            If decodeType Is Nothing AndAlso reference.PropertyArrayIndex = -1 AndAlso field IsNot Nothing Then
                Dim attributes() As Object = field.GetCustomAttributes(GetType(AsnMapToComplexTypeAttribute), False)
                If attributes.Length > 0 Then
                    decodeType = CType(attributes(0), AsnMapToComplexTypeAttribute).ComplexType
                Else
                    attributes = field.GetCustomAttributes(GetType(AsnMapToPrimitiveAttribute), False)
                    If attributes.Length > 0 Then decodeType = CType(attributes(0), AsnMapToPrimitiveAttribute).ValueType
                End If
            End If

            If decodeType IsNot Nothing AndAlso value.SourceBytes IsNot Nothing Then
                Dim decoded As Object = AsnDecoder.Decode(decodeType, value.SourceBytes)

                ' A list comes back as the list, not as its wrapper.
                If decodeType.IsGenericType AndAlso decodeType.GetGenericTypeDefinition() Is GetType(SequenceOfWrapper(Of )) Then
                    Return decoded.Objects
                End If

                Return decoded
            End If

            Return value.Value
        End Function

#End Region

    End Class

End Namespace
