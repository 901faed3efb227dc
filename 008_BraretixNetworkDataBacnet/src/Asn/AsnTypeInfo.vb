Imports System.Reflection

Namespace Asn

    ''' <summary>
    ''' Represents information about a BACnet type to be encoded or decoded in ASN.1 format.
    ''' </summary>        
    Public Class AsnTypeInfo

#Region "Fields"

        ''' <summary>
        ''' The type to be decoded or encoded.
        ''' </summary>        
        Private m_ObjectType As Type

        ''' <summary>
        ''' The members to be encoded or decoded.
        ''' </summary>        
        Private m_Members As New AsnMemberCollection()

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets the members to be encoded or decoded.
        ''' </summary>        
        Public ReadOnly Property Members() As AsnMemberCollection
            Get
                Return Me.m_Members
            End Get
        End Property

        ''' <summary>
        ''' Gets the type to be decoded or encoded.
        ''' </summary>        
        Public ReadOnly Property ObjectType() As Type
            Get
                Return Me.m_ObjectType
            End Get
        End Property

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="objectType">The type to be decoded or encoded.</param>
        Public Sub New(ByVal objectType As Type)
            Me.m_ObjectType = objectType

            Dim inspectingType As Type = Me.m_ObjectType

            ' Walks every base type. DeclaredOnly makes each level report only its own members,
            ' including non-public ones, so inherited members are collected from the type that
            ' declares them.
            Do While inspectingType IsNot Nothing
                Dim members() As MemberInfo = inspectingType.GetMembers(BindingFlags.DeclaredOnly Or _
                                                                        BindingFlags.Instance Or _
                                                                        BindingFlags.Public Or _
                                                                        BindingFlags.NonPublic Or _
                                                                        BindingFlags.GetField Or _
                                                                        BindingFlags.GetProperty)

                Dim member As AsnMemberInfo
                For Each mi As MemberInfo In members
                    If mi.IsDefined(GetType(AsnMemberAttribute), True) Then
                        ' Only members carrying AsnMemberAttribute, including inherited
                        ' attributes, are encoded. All other members are ignored.
                        member = New AsnMemberInfo(mi)

                        ' Members are collected from the derived type up to the base types, and
                        ' the final order comes only from the sort below.
                        If Not Me.m_Members.Contains(member) Then
                            Me.m_Members.Add(member)
                        End If
                    End If
                Next
                inspectingType = inspectingType.BaseType
            Loop

            'Set the sort order
            Me.m_Members.SortByOrderNumber()
        End Sub

#End Region

    End Class
End Namespace
