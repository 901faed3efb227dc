''' <summary> Represents object that operate with values, which aspect differ depending
''' on a current <see cref="MeasurementSystem">Measurement System</see>. </summary>
Public Interface ISupportsMeasurementSystem

  ''' <summary> Changes measurement system. </summary>
  ''' <param name="newSystem"> The system to switch to. </param>
  Sub ChangeMeasurementSystem(ByVal newSystem As MeasurementSystem)

End Interface
