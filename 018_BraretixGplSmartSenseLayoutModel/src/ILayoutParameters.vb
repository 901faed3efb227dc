''' <summary>
''' A layout's settings, which know the layout they belong to.
''' </summary>
Public Interface ILayoutParameters
    Inherits ILayoutOwnedObject

End Interface
