' Holds a set of data entities that are not bound to a device and applies bulk operations to them.
' The measurement-system change, Save and Cancel each loop over every entity in turn. CopyTo and
' CopyFrom pair entities by position with another container.
#Region " Imports "


#End Region

Namespace Lon.Unbound

    ''' <summary>
    ''' Represents a container for SIS data entities that can be used without being bound to a particular device.
    ''' </summary>
    Public Class UnboundDataEntityContainer
        Inherits Entity

#Region " Fields "

        Private m_Name As String
        Private m_DataEntities As GenericNetworkObjectCollection(Of DataEntity)

#End Region

#Region " Properties "

        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property

        Public Overrides ReadOnly Property QueryPath() As String
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property DataEntities() As GenericNetworkObjectCollection(Of DataEntity)
            Get
                Return m_DataEntities
            End Get
        End Property

#End Region

#Region " Construction "

        Public Sub New()
            MyBase.New(Nothing)

            ' The collection is registered in SubObjects, so the base entity sees these data
            ' entities as its children.
            m_DataEntities = New GenericNetworkObjectCollection(Of DataEntity)()
            SubObjects.Add(m_DataEntities)
        End Sub

#End Region

#Region " Methods "

        Public Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            For Each item As DataEntity In DataEntities
                item.ChangeMeasurementSystem(newSystem)
            Next
        End Sub

        Public Sub Save()
            For Each dataEntitiy As DataEntity In DataEntities
                dataEntitiy.Save()
            Next
        End Sub

        Public Sub Cancel()
            For Each item As DataEntity In DataEntities
                item.Cancel()
            Next
        End Sub

        Public Sub CopyTo(ByVal container As UnboundDataEntityContainer)
            ' Entities are paired by index, and copying stops at the shorter collection. For
            ' example, with 5 entities here and 3 in the target, only indices 0 to 2 are copied.
            ' An empty target receives nothing.
            For i As Integer = 0 To DataEntities.Count - 1
                If container.DataEntities.Count <= i Then Exit For
                DataEntities(i).CopyTo(container.DataEntities(i))
            Next
        End Sub

        Public Sub CopyFrom(ByVal container As UnboundDataEntityContainer)
            ' This mirrors CopyTo in the other direction. The loop runs over the source's count
            ' and stops when this container runs out of entities.
            For i As Integer = 0 To container.DataEntities.Count - 1
                If DataEntities.Count <= i Then Exit For
                DataEntities(i).CopyFrom(container.DataEntities(i))
            Next
        End Sub

#End Region

    End Class

End Namespace
