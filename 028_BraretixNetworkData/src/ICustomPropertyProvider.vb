''' <summary> Implement this interface to provide API for accessing custom properties. </summary>
Public Interface ICustomPropertyProvider

  ''' <summary> Returns whether custom properties are supported. </summary>
  Function IsCustomPropertiesSupported() As Boolean

  ''' <summary> Retreives value for given custom property. </summary>
  ''' <param name="name"> Property name. </param>
  Function GetCustomPropertyValue(ByVal name As String) As String

  ''' <summary> Sets value for given custom property. </summary>
  ''' <param name="name"> Property name. </param>
  ''' <param name="value"> Property value. </param>
  Sub SetCustomPropertyValue(ByVal name As String, ByVal value As String)

End Interface
