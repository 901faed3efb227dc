Namespace Properties
  ''' <summary>
  ''' Marks the attributes that the JSON attribute providers accept.
  ''' </summary>
  Public Interface IJsonAttribute
  End Interface

  ''' <summary>
  ''' Marks the attributes that the XML attribute providers accept.
  ''' </summary>
  Public Interface IXmlAttribute
  End Interface
End Namespace
