Option Explicit On 
Option Infer Off
Option Strict On

''' <summary>
''' Manages tools exposed by a <see cref="IPropertyGroupContainer"/>.
''' </summary>
''' <remarks></remarks>
Public Interface IPropertyGroupContainerToolService


  ''' <summary>
  ''' Registers tools available in <see cref="IPropertyGroupContainer.Tools"/>.
  ''' </summary>
  ''' <param name="container">Owner of <see cref="IPropertyGroupContainer.Tools"/> to "Register".</param>
  ''' <remarks></remarks>
  Sub RegisterPropertyGroupContainerTools(container As IPropertyGroupContainer)

  ''' <summary>
  ''' Unregisters tools exposed by <see cref="IPropertyGroupContainer.Tools"/>.
  ''' </summary>
  ''' <param name="container">Owner of <see cref="IPropertyGroupContainer.Tools"/> to "Unregister".</param>
  ''' <remarks></remarks>
  Sub UnregisterPropertyGroupContainerTools(container As IPropertyGroupContainer)

  ''' <summary>
  ''' Updates the status of all tools exposed by <see cref="IPropertyGroupContainer.Tools"/>.
  ''' </summary>
  ''' <param name="container">Owner of <see cref="IPropertyGroupContainer.Tools"/> to "Refresh".</param>
  ''' <remarks></remarks>
  Sub RefreshPropertyGroupContainerTools(container As IPropertyGroupContainer)

  ''' <summary>
  ''' Returns the tools registered for the specified container.
  ''' </summary>
  ''' <param name="container">Owner of the tools.</param>
  Function GetRegisteredPropertyGroupContainerTools(container As IPropertyGroupContainer) As List(Of Control)

  ''' <summary>
  ''' Registers one tool of the specified container.
  ''' </summary>
  ''' <param name="container">Owner of the tool.</param>
  ''' <param name="tool">Tool to register.</param>
  Sub RegisterPropertyGroupContainerTool(container As IPropertyGroupContainer, tool As Control)

  ''' <summary>
  ''' Unregisters one tool of the specified container.
  ''' </summary>
  ''' <param name="container">Owner of the tool.</param>
  ''' <param name="tool">Tool to unregister.</param>
  Sub UnregisteredPropertyGroupContainerTool(container As IPropertyGroupContainer, tool As Control)

End Interface
