' Serializes a shape property collection as name/string pairs. In the other direction it holds the
' received SerializationInfo until SetSerializedValues hands each string to the matching property.
' The public constructor prepares a bag for writing, while the serialization constructor and
' SetObjectData prepare one for reading. Both fields are NonSerialized, so only the entries added
' in GetObjectData travel.
Imports System.Runtime.Serialization
Imports System.Runtime.Remoting.Metadata
Imports Braretix.Shared.Serialization

Namespace Shapes

    ''' <exclude/>
    <Serializable, SoapType(Embedded:=True)> _
    Friend Class ShapePropertyBag
        Inherits SerializableObject

#Region " Fields "

        <NonSerialized()> _
        Private m_SerializationData As SerializationInfo
        <NonSerialized()> _
        Private m_PropertiesToSerialize As ShapePropertyCollection

#End Region


#Region " Properties "

        ''' <summary>
        ''' True only for a received bag whose data has not yet been applied and holds at least one
        ''' entry.
        ''' </summary>
        Public ReadOnly Property HasSerializedProperties() As Boolean
            Get
                If m_SerializationData Is Nothing Then
                    Return False
                End If


                Return m_SerializationData.MemberCount > 0
            End Get
        End Property

#End Region


#Region " Construction "

        Public Sub New(ByVal properties As ShapePropertyCollection)
            m_PropertiesToSerialize = properties
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)

            m_SerializationData = info
        End Sub

#End Region


#Region " Methods "

        Public Sub SetSerializedValues(ByVal properties As ShapePropertyCollection)
            Dim propValue As String
            Dim prop As ShapeProperty

            ' Requires a received bag: on a bag built for writing, or after a previous call,
            ' m_SerializationData is Nothing and this line throws.
            Dim i = m_SerializationData.GetEnumerator()
            While i.MoveNext()
                prop = properties(i.Current.Name)
                ' An entry for which the collection yields no property is ignored.
                If prop IsNot Nothing Then
                    propValue = m_SerializationData.GetString(i.Current.Name)
                    prop.SetSerializedValue(propValue)
                End If
            End While

            m_SerializationData = Nothing
        End Sub

        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            If Not m_PropertiesToSerialize Is Nothing Then
                For Each prop In m_PropertiesToSerialize
                    ' Properties reporting CanBeSerialized False are not written, so on load they
                    ' keep the value they were constructed with.
                    If prop.CanBeSerialized Then
                        info.AddValue(prop.Name, prop.GetValueToSerialize)
                    End If
                Next
            End If
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            m_SerializationData = info
        End Sub

#End Region

    End Class
End Namespace
