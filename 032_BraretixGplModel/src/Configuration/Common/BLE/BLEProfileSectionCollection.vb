Namespace Configuration.Common.BLE
  ''' <summary>
  ''' Represents a collection of <see cref="BLEProfileSection"/> objects.
  ''' </summary>
  Public Class BLEProfileSectionCollection
    Inherits Braretix.Shared.Properties.ObjectPropertyContainerCollection(Of BLEProfileSection)
  End Class
End Namespace
