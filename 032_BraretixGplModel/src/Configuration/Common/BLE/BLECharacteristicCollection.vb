Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.Common.BLE
  ''' <summary>
  ''' Represents a collection of <see cref="BLECharacteristic"/> objects.
  ''' </summary>
  Public Class BLECharacteristicCollection
    Inherits ObjectPropertyContainerCollection(Of IBLECharacteristic)

  End Class
End Namespace
