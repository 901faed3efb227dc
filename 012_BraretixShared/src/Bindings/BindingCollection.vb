Namespace Bindings
''' <summary>
''' Represents a collections of binding objects.
''' </summary>
Public Class BindingCollection
    Inherits Collections.PowerList(Of IBinding)

End Class
End Namespace
