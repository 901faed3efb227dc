''' =======================================================================
''' <summary>
''' The IReferenceable interface defines an object which could be the
''' target of a reference
''' </summary>
''' =======================================================================
Public Interface IReferenceable
   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the number of the referenceable object
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property Number() As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the name of the referenceable object
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property Name() As String

   ''' ----------------------------------------------------------------------
   ''' <summary>
   ''' Gets the description of the referenceable object
   ''' </summary>
   ''' ----------------------------------------------------------------------
   ReadOnly Property Description() As String
End Interface
