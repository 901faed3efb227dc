Namespace CodeLibrary
   ''' ============================================================
   ''' <summary>
   ''' AutoIncretemtMode works in concert with an IBlockAssociationDriven
   ''' interface to automaticaly increment after the last associated block in
   ''' the last associated block hierarchy, ie., parent user block.
   ''' </summary>
   ''' ============================================================
   Public Enum AutoIncrementMode

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' No autoincremtation
      ''' </summary>
      ''' ----------------------------------------------------------------------
      None

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Auto increment to next modulo according to last associated block
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ToNextSlot

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Auto increment to next slot availble 
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ToNew

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Auto increment to next ResouceGroup's incremented by one
      ''' </summary>
      ''' ----------------------------------------------------------------------
      ToNextResource

      ''' ----------------------------------------------------------------------
      ''' <summary>
      ''' Auto increment as the application's toolbar button reads it back: any mode that allows it
      ''' </summary>
      ''' ----------------------------------------------------------------------
      Increment
   End Enum
End Namespace
