Imports Braretix.Network.Data.Units

''' <summary> Implemented by objects containing properties with units. </summary>
Public Interface IUnitsHolder

  ''' <summary> Gets or sets the object's units. </summary>
  Property Units() As Unit

  ''' <summary> Changes the units of this holder. </summary>
  ''' <param name="newUnits"> Specifies the new units. </param>
  Sub ChangeUnits(ByVal newUnits As EngineeringUnits)

End Interface
