Namespace Serialization
''' <summary>
''' Marks a property whose value the serializers may cache, and for which operations.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)> _
Public Class SerializationCacheAttribute
    Inherits Attribute

    ''' <summary> The serialization operations the cache applies to. </summary>
    <Flags()> _
    Public Enum CacheModes
        Read = 1
    End Enum

    Private ReadOnly m_Mode As CacheModes

    Public Sub New(ByVal mode As CacheModes)
        Me.m_Mode = mode
    End Sub

    ''' <summary> Gets the operations the cache applies to. </summary>
    Public ReadOnly Property Mode() As CacheModes
        Get
            Return Me.m_Mode
        End Get
    End Property
End Class

''' <summary>
''' The serialization cache of the advanced (Xml/Json) serializers.
''' </summary>
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)> _
Public Class AdvancedSerializationCacheAttribute
    Inherits SerializationCacheAttribute

    Public Sub New(ByVal mode As CacheModes)
        MyBase.New(mode)
    End Sub
End Class
End Namespace
