' Custom insertion plus a flag that tells whether custom insertion is required.
Namespace Configuration
Public Interface IConditionalCustomProjectResourceInsertion
    Inherits ICustomProjectResourceInsertion

    ReadOnly Property RequiresCustomInsertion As Boolean

End Interface
End Namespace
