' Wraps one reflected field or property that carries BcpMemberAttribute. It caches the member's
' attributes, its Order, its declared type and the wire category that the encoder dispatches on.
' The constructor does all of this classification once, so BcpEncoder can sort and write members
' without further type checks. GetValue and SetValue hide whether the member is a field or a
' property.
Imports System.Collections.Generic
Imports System.Reflection

Namespace BcpProtocol.v3.Encoding
    Public Class BcpMemberInfo
        Private m_ReflectionMember As MemberInfo
        ''' <summary>
        ''' Stays at zero when no BcpMemberAttribute is present.
        ''' </summary>
        Private m_Order As Integer
        Private m_BcpDataType As BcpMemberDataType
        Private m_MemberType As Type
        Private m_Attributes As List(Of Attribute)

        Public ReadOnly Property ReflectionMember() As MemberInfo
            Get
                Return m_ReflectionMember
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_ReflectionMember.Name
            End Get
        End Property

        Public ReadOnly Property Order() As Integer
            Get
                Return m_Order
            End Get
        End Property

        Public ReadOnly Property BcpDataType() As BcpMemberDataType
            Get
                Return m_BcpDataType
            End Get
        End Property

        Public ReadOnly Property MemberType() As Type
            Get
                Return m_MemberType
            End Get
        End Property

        Public ReadOnly Property Attributes() As List(Of Attribute)
            Get
                Return m_Attributes
            End Get
        End Property

        Public Sub New(ByVal reflectionMember As MemberInfo)
            Dim attrs As Object()

            Me.m_Attributes = New List(Of Attribute)
            Me.m_ReflectionMember = reflectionMember
            ' Inherited attributes are included. When more than one BcpMemberAttribute is found,
            ' the last one seen sets Order.
            attrs = Me.m_ReflectionMember.GetCustomAttributes(True)
            For Each attr As Object In attrs
                Me.m_Attributes.Add(CType(attr, Attribute))
                If (TypeOf attr Is BcpMemberAttribute) Then
                    Me.m_Order = CType(attr, BcpMemberAttribute).Order
                End If
            Next attr
            ' Only properties and fields are expected here; anything that is not a PropertyInfo is
            ' cast to FieldInfo.
            If (TypeOf Me.m_ReflectionMember Is PropertyInfo) Then
                Me.m_MemberType = CType(Me.m_ReflectionMember, PropertyInfo).PropertyType
            Else
                Me.m_MemberType = CType(Me.m_ReflectionMember, FieldInfo).FieldType
            End If
            ' Select Case True takes the first Case whose condition holds, so the order of the
            ' cases matters. Enums are caught before the integer cases, and Byte() is classified
            ' as ByteArray before the integer-array cases are reached. Any type not listed falls
            ' through to ByteArray.
            Select Case True
                Case m_MemberType.IsEnum
                    m_BcpDataType = BcpMemberDataType.Enumeration

                Case m_MemberType Is GetType(Byte())
                    m_BcpDataType = BcpMemberDataType.ByteArray

                Case m_MemberType Is GetType(String())
                    m_BcpDataType = BcpMemberDataType.StringArray

                Case m_MemberType Is GetType(List(Of String))
                    m_BcpDataType = BcpMemberDataType.StringArray

                ' Covers any enum array; for example, a DayOfWeek() member becomes
                ' EnumerationArray.
                Case m_MemberType.IsArray AndAlso m_MemberType.GetElementType.IsEnum
                    m_BcpDataType = BcpMemberDataType.EnumerationArray

                Case m_MemberType Is GetType(Boolean)
                    m_BcpDataType = BcpMemberDataType.Boolean

                Case m_MemberType Is GetType(Boolean())
                    m_BcpDataType = BcpMemberDataType.BooleanArray

                Case m_MemberType Is GetType(List(Of Boolean))
                    m_BcpDataType = BcpMemberDataType.BooleanArray

                Case m_MemberType Is GetType(Short), _
                    m_MemberType Is GetType(Int32), _
                    m_MemberType Is GetType(Int64), _
                    m_MemberType Is GetType(SByte)
                    m_BcpDataType = BcpMemberDataType.Integer

                Case m_MemberType Is GetType(Short()), _
                    m_MemberType Is GetType(Int32()), _
                    m_MemberType Is GetType(Int64()), _
                    m_MemberType Is GetType(SByte())
                    m_BcpDataType = BcpMemberDataType.IntegerArray

                Case m_MemberType Is GetType(List(Of Short)), _
                    m_MemberType Is GetType(List(Of Int32)), _
                    m_MemberType Is GetType(List(Of Int64)), _
                    m_MemberType Is GetType(List(Of SByte))
                    m_BcpDataType = BcpMemberDataType.IntegerArray

                ' Unsigned types share the same Integer category as the signed ones above.
                Case m_MemberType Is GetType(UShort), _
                    m_MemberType Is GetType(UInt32), _
                    m_MemberType Is GetType(UInt64), _
                    m_MemberType Is GetType(Byte)
                    m_BcpDataType = BcpMemberDataType.Integer

                Case m_MemberType Is GetType(UShort()), _
                    m_MemberType Is GetType(UInt32()), _
                    m_MemberType Is GetType(UInt64()), _
                    m_MemberType Is GetType(Byte())
                    m_BcpDataType = BcpMemberDataType.IntegerArray

                Case m_MemberType Is GetType(List(Of UShort)), _
                    m_MemberType Is GetType(List(Of UInt32)), _
                    m_MemberType Is GetType(List(Of UInt64)), _
                    m_MemberType Is GetType(List(Of Byte))
                    m_BcpDataType = BcpMemberDataType.IntegerArray

                ' Matches List(Of T) for any enum T by checking the open generic definition and
                ' then its single type argument.
                Case m_MemberType.IsGenericType AndAlso _
                    m_MemberType.GetGenericTypeDefinition Is GetType(List(Of )) AndAlso _
                    m_MemberType.GetGenericArguments()(0).IsEnum
                    m_BcpDataType = BcpMemberDataType.EnumerationArray
                Case m_MemberType Is GetType(String)
                    m_BcpDataType = BcpMemberDataType.String
                Case m_MemberType Is GetType(Byte()())
                    m_BcpDataType = BcpMemberDataType.ByteArrayArray
                Case m_MemberType Is GetType(List(Of Byte()))
                    m_BcpDataType = BcpMemberDataType.ByteArrayArray
                ' Types not recognized above default to ByteArray, whose writer expects the value
                ' to be a byte array.
                Case Else
                    m_BcpDataType = BcpMemberDataType.ByteArray
            End Select
        End Sub

        Public Function GetValue(ByVal obj As Object) As Object
            If (TypeOf Me.m_ReflectionMember Is PropertyInfo) Then
                ' The property is read with Nothing as its index arguments, which suits
                ' non-indexed properties.
                Return CType(Me.m_ReflectionMember, PropertyInfo).GetValue(obj, Nothing)
            End If
            Return CType(Me.m_ReflectionMember, FieldInfo).GetValue(obj)
        End Function

        ''' <summary>
        ''' Writes value into obj using the same property-or-field split as GetValue.
        ''' </summary>
        Public Sub SetValue(ByVal obj As Object, ByVal value As Object)
            If (TypeOf Me.m_ReflectionMember Is PropertyInfo) Then
                CType(Me.m_ReflectionMember, PropertyInfo).SetValue(obj, value, Nothing)
            Else
                CType(Me.m_ReflectionMember, FieldInfo).SetValue(obj, value)
            End If
        End Sub

        Public Function IsAttributeDefined(ByVal type As Type) As Boolean
            For Each attr As Attribute In Me.m_Attributes
                ' The check compares exact runtime types, so an attribute derived from the
                ' requested type does not count as a match.
                If (attr.GetType Is type) Then
                    Return True
                End If
            Next attr
            Return False
        End Function
    End Class
End Namespace
