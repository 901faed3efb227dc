' A plain list of attribute change entries that adds no members.
Namespace Properties

    Public Class AttributeChangeCollection
        Inherits List(Of AttributeChangeInfo)

    End Class

End Namespace
