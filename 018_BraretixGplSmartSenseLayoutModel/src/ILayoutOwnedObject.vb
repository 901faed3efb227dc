''' <summary>
''' Exposes the layout that an object belongs to.
''' </summary>
Public Interface ILayoutOwnedObject
    ReadOnly Property Layout As ILayout

End Interface
