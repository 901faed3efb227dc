' Assigns an id to a point, and the optional reserved ids default to Nothing.
Namespace Configuration.IP

    Public Interface IIPPointComponentIdGenerator

        Sub GeneratePointId(ByVal point As IIPPointComponent, Optional ByVal reservedIds As IEnumerable(Of Integer) = Nothing)

    End Interface

End Namespace
