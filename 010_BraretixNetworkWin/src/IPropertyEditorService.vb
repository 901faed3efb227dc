''' <summary>
''' A service shared between <see cref="PropertyEditor"/> instances and registered through an
''' <see cref="IPropertyEditorServiceManager"/>.
''' </summary>
''' <remarks></remarks>
Public Interface IPropertyEditorService

End Interface
