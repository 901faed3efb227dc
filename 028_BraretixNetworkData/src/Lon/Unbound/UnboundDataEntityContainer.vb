' Groups DataEntity objects that are not bound to a network and applies a change of measurement
' system, Save and Cancel to each of them in turn. CopyTo and CopyFrom pair entities by position
' with another container and stop at the end of the shorter collection, so extra entities on
' either side are left untouched.
Namespace Lon.Unbound
    Public Class UnboundDataEntityContainer

        Inherits [Entity]

#Region "Fields"

        Private m_DataEntities As GenericNetworkObjectCollection(Of DataEntity)

#End Region

#Region "Properties"

        Public Overrides Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property
        Private m_Name As String

        Public Overrides ReadOnly Property QueryPath() As String
            Get
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property DataEntities() As GenericNetworkObjectCollection(Of DataEntity)
            Get
                Return Me.m_DataEntities
            End Get
        End Property

#End Region

#Region "Methods"

        Public Sub New()
            MyBase.New(Nothing)
            Me.m_DataEntities = New GenericNetworkObjectCollection(Of DataEntity)()
            ' Adding the collection to SubObjects makes it one of the child collections the base
            ' entity keeps.
            MyBase.SubObjects.Add(Me.m_DataEntities)
        End Sub

        Public Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)
            Dim e As DataEntity
            For Each e In Me.DataEntities
                e.ChangeMeasurementSystem(newSystem)
            Next
        End Sub

        Public Sub Save()
            For Each e As DataEntity In Me.DataEntities
                e.Save()
            Next
        End Sub

        Public Sub Cancel()
            For Each e As DataEntity In Me.DataEntities
                e.Cancel()
            Next
        End Sub

        Public Sub CopyTo(ByVal container As UnboundDataEntityContainer)
            ' For example, with 3 entities here and 2 in the target, only indices 0 and 1 are
            ' copied.
            For i As Integer = 0 To Me.DataEntities.Count - 1
                If container.DataEntities.Count <= i Then Exit For
                Me.DataEntities(i).CopyTo(container.DataEntities(i))
            Next
        End Sub

        Public Sub CopyFrom(ByVal container As UnboundDataEntityContainer)
            ' The mirror of CopyTo: the other container is the source, and copying stops when this
            ' container runs out of entities.
            For i As Integer = 0 To container.DataEntities.Count - 1
                If Me.DataEntities.Count <= i Then Exit For
                Me.DataEntities(i).CopyFrom(container.DataEntities(i))
            Next
        End Sub

#End Region

    End Class
End Namespace
