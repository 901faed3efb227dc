Imports Braretix.Shared.Properties

Namespace Configuration.Common.BLE
  ''' <summary>
  ''' Represents a collection of <see cref="BLEService"/> objects.
  ''' </summary>
  Public Class BLEServiceCollection
    Inherits ObjectPropertyContainerCollection(Of BLEService)

  End Class
End Namespace
