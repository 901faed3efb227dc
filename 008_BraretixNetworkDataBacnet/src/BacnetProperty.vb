' Adds BACnet metadata to a named object property: a null flag, plus values taken from attributes
' on the member that declares the property, namely its property identifier, whether it is
' optional, its ASN primitive type and a network timeout. The identifier is resolved lazily and
' cached; the other values are looked up on each access.
Imports System.Reflection
Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Shared.Properties

''' <summary>
''' Represents a bacnet property 
''' </summary>
Public MustInherit Class BacnetProperty
    Inherits ObjectProperty

#Region " VARIABLES "
    Dim m_IsNull As Boolean
    ''' <summary>
    ''' -2 marks the identifier as not yet resolved; the getter below replaces it on first read.
    ''' </summary>
    Dim m_PropertyIdentifier As PropertyIdentifier = -2
#End Region

#Region " PROPERTIES "

    <AsnMember()> Public Overridable Property IsNull As Boolean
        Get
            Return m_IsNull
        End Get
        Set(value As Boolean)
            m_IsNull = value
        End Set
    End Property

    Public ReadOnly Property PropertyIdentifier As PropertyIdentifier
        Get
            If m_PropertyIdentifier = -2 Then
                ' Only the first matching attribute is used, and a member without one is cached as
                ' Unknown.
                Dim customAttributs() As Object = Me.DeclaringReflectionMember.GetCustomAttributes(GetType(PropertyIdentifierAttribute), True)
                If customAttributs.Length > 0 Then
                    m_PropertyIdentifier = CType(customAttributs(0), PropertyIdentifierAttribute).Identifier
                Else
                    m_PropertyIdentifier = PropertyIdentifier.Unknown
                End If
            End If

            Return m_PropertyIdentifier
        End Get
    End Property

    Public ReadOnly Property IsOptional As Boolean
        Get
            If Me.DeclaringReflectionMember Is Nothing Then Return False
            Return Me.DeclaringReflectionMember.IsDefined(GetType(AsnOptionalAttribute), True)
        End Get
    End Property

    Public ReadOnly Property PrimitiveType As AsnPrimitiveType
        Get
            ' An explicit primitive mapping on the member wins; otherwise the type comes from
            ' ValueType, which the units wrapper reports as Single when its value type is Double,
            ' so such a property maps as Single.
            If Me.DeclaringReflectionMember IsNot Nothing AndAlso Me.DeclaringReflectionMember.IsDefined(GetType(AsnMapToPrimitiveAttribute), True) Then
                Dim attr As AsnMapToPrimitiveAttribute = CType(Me.DeclaringReflectionMember.GetCustomAttributes(GetType(AsnMapToPrimitiveAttribute), True)(0), AsnMapToPrimitiveAttribute)
                Return attr.PrimitiveType
            End If
            Return AsnUtils.GetAsnPrimitiveType(Me.ValueType)
        End Get
    End Property

    Public ReadOnly Property NetworkTimeOut As Integer
        Get
            If Me.DeclaringReflectionMember.IsDefined(GetType(NetworkTimeOutAttribute), True) Then
                Return CInt(CType(Me.DeclaringReflectionMember.GetCustomAttributes(GetType(NetworkTimeOutAttribute), True)(0), NetworkTimeOutAttribute).TimeOut)
            Else
                ' -1 means the member carries no timeout attribute.
                Return -1
            End If
        End Get
    End Property

#End Region

#Region " CONSTRUCTORS "

    Protected Sub New(owner As Object, name As String, isNull As Boolean)
        MyBase.New(owner, name)
        Me.m_IsNull = isNull
    End Sub

#End Region

End Class
