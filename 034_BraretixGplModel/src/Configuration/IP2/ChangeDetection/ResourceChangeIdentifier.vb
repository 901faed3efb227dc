Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Identifies a resource-model resource or one of its sub-object.
    ''' </summary>
    Public Class ResourceChangeIdentifier
        Inherits ChangeIdentifier

        ' Property fields.
        Private _Type As Type
        Private _Index As Integer

        ' Properties.

        ''' <summary>
        ''' Gets the resource type.
        ''' </summary>
        Public ReadOnly Property Type As Type
            Get
                Return Me._Type
            End Get
        End Property
        ''' <summary>
        ''' Gets the resource index.
        ''' </summary>
        Public ReadOnly Property Index As Integer
            Get
                Return Me._Index
            End Get
        End Property

        ' Constructors.

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="type">The resource type.</param>
        ''' <param name="index">The resource index.</param>
        Public Sub New(ByVal type As Type, ByVal index As Integer)
            Me._Type = type
            Me._Index = index
        End Sub

        ' Methods.

        Public Overrides Function IsEqual(ByVal otherIdentifier As ChangeIdentifier) As Boolean
            ' TryCast gives Nothing for Nothing and for other ChangeIdentifier subclasses, so both
            ' compare unequal.
            Dim otherResource As ResourceChangeIdentifier = TryCast(otherIdentifier, ResourceChangeIdentifier)

            If otherResource Is Nothing Then
                Return False
            ElseIf Me.Type IsNot otherResource.Type Then
                ' Exact type match: a derived resource type is not equal to its base type, even
                ' with the same Index.
                Return False
            ElseIf Me.Index <> otherResource.Index Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Gets an identifier for the given resource.
        ''' </summary>
        ''' <param name="resource">The resource.</param>
        Public Shared Function GetIdentifier(ByVal resource As ResourceUsageInfo) As ResourceChangeIdentifier
            ' GetType() gives the runtime type, so resources of different concrete types with the
            ' same Index get different identifiers. A null resource throws here.
            Return New ResourceChangeIdentifier(resource.GetType(), resource.Index)
        End Function
    End Class
End Namespace
