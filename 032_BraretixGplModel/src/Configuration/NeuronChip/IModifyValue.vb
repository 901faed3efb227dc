Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.NeuronChip
	''' <summary>
	''' Adds the value node and its mode bit field to IValueHolder.
	''' </summary>
	Public Interface IModifyValue
		Inherits IValueHolder

    ''' <summary>
    '''   Value property
    ''' </summary>
    Property Value() As ScalarTreeNode

    ''' <summary>
    ''' Mode Property
    ''' </summary>
    Property Mode As BitFieldTreeNode

	End Interface
End Namespace
