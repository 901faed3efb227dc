Namespace CustomEnumerations

  ''' <summary>
  ''' An element of the enumeration tree holding enumerations and groups of enumerations: the
  ''' enumeration managers and their groups.
  ''' </summary>
  Public Interface IEnumerationContainer

    ReadOnly Property Enumerations As EnumerationCollection

    ReadOnly Property Groups As EnumerationGroupCollection

  End Interface

End Namespace
