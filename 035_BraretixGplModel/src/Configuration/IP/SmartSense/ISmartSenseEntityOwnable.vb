' Lets an object report and be given the SmartSense entity owning it.
Namespace Configuration.IP.SmartSense
  Public Interface ISmartSenseEntityOwnable
    ReadOnly Property OwningEntity() As ISmartSenseEntity
    Sub SetOwningEntity(ByVal entity As ISmartSenseEntity)
  End Interface
End Namespace
