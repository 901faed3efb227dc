Namespace BcpProtocol.v3.FieldBus

  ''' <summary> Type of a field bus PDU (BACnet numbering; Response closes a LON request). </summary>
  Public Enum PduType
    ConfirmedRequest = 0
    UnconfirmedRequest = 1
    SimpleAck = 2
    ComplexAck = 3
    SegmentAck = 4
    [Error] = 5
    Reject = 6
    Abort = 7
    Response = 8
  End Enum

  ''' <summary> Field buses a server supports. </summary>
  Public Enum FieldBusType
    Lon
    Bacnet
  End Enum

End Namespace
