' Exposes a read-write flag telling whether an object has been commissioned.
Namespace Configuration.NeuronChip
	Public Interface ICommissionnable

    Property Commissionned As Boolean

  End Interface
End Namespace
