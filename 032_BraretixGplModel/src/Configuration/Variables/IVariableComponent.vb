Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries

Namespace Configuration.Variables

  ''' <summary>
  ''' Marks an object as variable in the varible tree
  ''' </summary>
  Public Interface IVariableComponent
    Inherits ITreeNode(Of IVariableComponent), IObjectPropertyContainer, IQueryableTarget, IQueryManagerProvider

    ''' <summary>
    ''' FullName is a GenericProperty(Of String) object rather than a plain String.
    ''' </summary>
    ReadOnly Property VariableManager As VariableManager
    ReadOnly Property FullName As GenericProperty(Of String)

  End Interface

  ''' <summary>
  ''' Marks an object as variable container 
  ''' </summary>
  Public Interface IVariableContainer
    ''' <summary>
    ''' Containers expose the whole tree of variable components as one node container.
    ''' </summary>
    ReadOnly Property VariableTree As ITreeNodeContainer(Of IVariableComponent)
  End Interface
End Namespace
