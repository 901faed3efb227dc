''' <summary>
''' A BitString made from a list of its set values, as the device emulator (014) builds the
''' EventEnable and LimitEnable bit strings from its configuration.
''' </summary>
Partial Public Class BitString(Of T As Structure)

   Public Sub New(ByVal values As IEnumerable(Of T))
      MyBase.New(values)
   End Sub

End Class
