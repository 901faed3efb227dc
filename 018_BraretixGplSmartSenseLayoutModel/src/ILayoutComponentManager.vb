' Contract for the object that creates layout components, optionally under a given integer id. It
' also looks them up by id or by type and raises events when a component is created or disposed.
Imports Braretix.Shared.Properties

Public Interface ILayoutComponentManager

    Event ComponentCreated(ByVal Sender As Object, ByVal e As EventArgs)
    Event ComponentDisposed(ByVal Sender As Object, ByVal e As EventArgs)

    ReadOnly Property Components As IEnumerable(Of SmartSenseLayoutComponent)
    Function CreateComponent(Of T As ILayoutComponent)() As ILayoutComponent
    Function CreateComponent(Of T As ILayoutComponent)(id As Integer) As ILayoutComponent
    Function GetComponent(id As Integer) As ILayoutComponent
    Function GetComponent(Of T As ILayoutComponent)(id As Integer) As T
    Function GetComponents(Of T As ILayoutComponent)() As List(Of T)

End Interface
