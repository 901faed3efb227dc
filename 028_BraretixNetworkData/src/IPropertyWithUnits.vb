Imports Braretix.Network.Data.Units

''' <summary> Implemented by properties containing value and unit, defines how
''' they are managed and accessed. </summary>
Public Interface IPropertyWithUnits

  ''' <summary> Gets the units that the property holds the value in. </summary>
  ReadOnly Property BaseUnits() As Unit

  ''' <summary> Gets or sets the units that the property displays. </summary>
  Property Units() As Unit

  ''' <summary> Gets or sets the value expressed in <see cref="BaseUnits"/>. </summary>
  Property BaseValue() As Double

  ''' <summary> Gets the value formatted in string according to <see cref="Units"/>. </summary>
  ReadOnly Property FormattedValue() As String

  ''' <summary> Gets or sets whether the units are frozen. </summary>
  Property FreezeUnits() As Boolean

  ''' <summary> Resets this value units. </summary>
  Sub ResetUnits()

  ''' <summary> Changes the measurement system. </summary>
  Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)

  ''' <summary> Gets the value expressed in the given unit. </summary>
  Function GetValueForUnit(ByVal unit As Unit) As Object

  ''' <summary> Sets the value from one expressed in the given unit. </summary>
  Sub SetValueFromUnit(ByVal value As Object, ByVal unit As Unit)

  ''' <summary> Stores a value already in <see cref="BaseUnits"/>, without conversion. </summary>
  Sub FastSetBaseValue(ByVal value As Object)

  ''' <summary> Sets the units that the property holds the value in. </summary>
  Sub SetBaseUnits(ByVal units As Unit)

End Interface
