' A layout component that holds an indexed list of child components and raises events when a child
' is added or removed.
Imports Braretix.Shared.Properties

Imports System.Collections.Generic


Public Interface ILayoutContainer
    Inherits ILayoutComponent

    ReadOnly Property Components As IList(Of ILayoutComponent)

    Event ComponentAdded(sender As Object, e As LayoutContainerElementEventArgs)
    Event ComponentRemoved(sender As Object, e As LayoutContainerElementEventArgs)

End Interface
