Imports Braretix.Gpl.Model.Shapes.Blocks

''' =======================================================================
''' <summary>
''' The IGenericObject interface must be implemented by types derived
''' from the PrimeBlock class.
''' </summary>
''' =======================================================================
Public Interface IGenericBlock
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the System.Type of the associated PrimeBlock
   ''' </summary>
   ''' ----------------------------------------------------------------------
   Function GetPrimeBlockType() As Type
End Interface
