' Defines a point whose name and integer id are held in generic properties, plus an interface
' exposing a sequence of such points.
Imports Braretix.Shared.Properties

Namespace Configuration.IP

    Public Interface IIPPointComponent

        ReadOnly Property Name As GenericProperty(Of String)
        ReadOnly Property Id As GenericProperty(Of Integer)

    End Interface

    Public Interface IIPPointComponentEnumerable
        ReadOnly Property Points As IEnumerable(Of IIPPointComponent)
    End Interface

End Namespace
