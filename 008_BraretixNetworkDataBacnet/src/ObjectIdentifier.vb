' Identifies one object by type and instance number and converts between that pair and its packed
' 32-bit form, with the type in the upper 10 bits and the instance in the lower 22. The UInt32
' constructor and ToUInt32 reverse each other for instances that fit in 22 bits. The equality
' operators compare the two parts by value, and the ISerializable members write and read them
' under the keys ObjectType and InstanceId.
Imports Braretix.Shared.Tools
Imports System.Reflection

<Serializable>
Public Class ObjectIdentifier
    Implements Runtime.Serialization.ISerializable

    Private m_ObjectType As ObjectType

    Private m_InstanceId As Integer

    Public Property ObjectType As ObjectType
        Get
            Return Me.m_ObjectType
        End Get
        Set(value As ObjectType)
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

    Public Sub New()

    End Sub

    Public Sub New(objectType As ObjectType, instanceId As Integer)
        Me.m_ObjectType = objectType
        Me.m_InstanceId = instanceId
    End Sub

    ''' <summary>
    ''' Splits a packed value: for 33555666, the shift by 22 gives type 8, and the mask &amp;H3FFFFF
    ''' keeps instance 1234.
    ''' </summary>
    Public Sub New(int32Value As UInt32)
        Me.m_ObjectType = CType(CInt(int32Value >> 22), ObjectType)
        Me.m_InstanceId = CInt(int32Value And &H3FFFFFUL)
    End Sub

    ''' <summary>
    ''' Restores both fields from the keys written in ISerializable_GetObjectData, so the two must
    ''' keep the same key names.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        Me.m_ObjectType = CType(info.GetInt32("ObjectType"), ObjectType)
        Me.m_InstanceId = info.GetInt32("InstanceId")
    End Sub

    ''' <summary>
    ''' Return the type of the associated BacnetObject if the type is identified via a Map attribute.
    ''' </summary>
    Public Function GetAssociatedStandardObjectType() As Type
        ' Looks up the enum member by the name ToString gives. A value with no named member yields
        ' no field and the function returns Nothing, as it also does when the member lacks a
        ' MapToStandardObjectAttribute.
        Dim field As FieldInfo = GetType(ObjectType).GetField(Me.ObjectType.ToString())
        If field IsNot Nothing Then
            Dim attributes() As Object = field.GetCustomAttributes(GetType(MapToStandardObjectAttribute), False)
            If attributes.Length > 0 Then
                Return DirectCast(attributes(0), MapToStandardObjectAttribute).ObjectType
            End If
        End If
        Return Nothing
    End Function

    Public Overrides Function ToString() As String
        Return EnumTools.GetEnumMemberDescription(GetType(ObjectType), Me.ObjectType) & " " & Me.InstanceId
    End Function

    ''' <summary>
    ''' Compute the uint32 value of the identifier according to the ASN.1 encoding rules.
    ''' </summary>
    Public Function ToUInt32() As UInt32
        ' Type 8 with instance 1234 gives 8 << 22 = 33554432, which ORed with 1234 becomes
        ' 33555666.
        Return CUInt(Convert.ToUInt32(Me.m_ObjectType) << 22 Or Me.m_InstanceId)
    End Function

    Public Shared Operator =(ByVal identifier1 As ObjectIdentifier, ByVal identifier2 As ObjectIdentifier) As Boolean
        ' Two Nothing references count as equal and one Nothing against an instance as unequal, so
        ' callers may compare without null checks.
        If identifier1 Is Nothing AndAlso identifier2 Is Nothing Then
            Return True
        End If

        If identifier1 Is Nothing OrElse identifier2 Is Nothing Then
            Return False
        End If

        If identifier1.InstanceId <> identifier2.InstanceId OrElse identifier1.ObjectType <> identifier2.ObjectType Then
            Return False
        End If

        Return True
    End Operator

    Public Shared Operator <>(ByVal identifier1 As ObjectIdentifier, ByVal identifier2 As ObjectIdentifier) As Boolean
        Return Not identifier1 = identifier2
    End Operator

#Region "ISerializable Members"

    Private Sub ISerializable_GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext) Implements Runtime.Serialization.ISerializable.GetObjectData
        info.AddValue("ObjectType", CInt(Me.ObjectType))
        info.AddValue("InstanceId", Me.m_InstanceId)
    End Sub

#End Region

End Class
