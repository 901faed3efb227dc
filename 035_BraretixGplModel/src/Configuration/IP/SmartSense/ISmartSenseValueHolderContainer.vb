Namespace Configuration.IP.SmartSense

  ''' <summary>
  ''' Represents smartsense object that can hold values.
  ''' </summary>
  Public Interface ISmartSenseValueHolderContainer
    ''' <summary>
    ''' Gets the value holders.
    ''' </summary>
    ''' <param name="includeIndirect">If true, gets also the indirect value holders.</param>
    Function GetValueHolders(ByVal includeIndirect As Boolean) As System.Collections.Generic.List(Of SmartSenseValueHolder)
  End Interface
End Namespace
