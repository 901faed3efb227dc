''' <summary>
''' Interface to manage services shared between <see cref="PropertyEditor"/> instances.
''' </summary>
''' <remarks></remarks>
Public Interface IPropertyEditorServiceManager

  ''' <summary>
  ''' Registers a service, if it is not already registered.
  ''' </summary>
  ''' <param name="service">The service to register</param>
  ''' <remarks></remarks>
  Sub RegisterService(service As IPropertyEditorService)

End Interface
