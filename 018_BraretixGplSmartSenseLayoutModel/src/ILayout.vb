' Describes a layout as its parameters, a component manager and its top-level components.
Imports Braretix.Shared.Properties

Public Interface ILayout
    ReadOnly Property Parameters As ILayoutParameters
    ReadOnly Property ComponentManager As ILayoutComponentManager

    ReadOnly Property RootComponents As IList(Of ILayoutComponent)

End Interface
