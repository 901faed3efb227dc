''' <summary>
''' A network device that speaks BACnet (the callers only test a device for it).
''' </summary>
Public Interface IBacnetDevice
End Interface
