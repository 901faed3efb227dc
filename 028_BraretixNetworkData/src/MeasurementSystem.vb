''' <summary> Measurement systems in which values can be expressed. </summary>
Public Enum MeasurementSystem
  ''' <summary>
  ''' Metric is 0, so it is the value of an unset field.
  ''' </summary>
  Metric = 0
  US = 1
  ''' <summary> No system known, as for a block outside a project. </summary>
  Unknown = -1
  ''' <summary> The names the SmartSense model uses for Metric and US. </summary>
  SI = Metric
  International = Metric
  Imperial = US
  ImperialUnits = US
End Enum
