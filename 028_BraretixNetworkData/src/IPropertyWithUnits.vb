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

End Interface
