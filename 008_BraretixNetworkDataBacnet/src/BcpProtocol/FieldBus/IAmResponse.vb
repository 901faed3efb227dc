' Holds a decoded I-Am announcement: the sender's address, then its device instance, maximum APDU
' length, segmentation support and vendor identifier, all as plain BCP members.
#Region " Imports "

Imports Braretix.Network.Data.BcpProtocol.v3
Imports Braretix.Network.Data.Bacnet.Encoding

#End Region

Namespace BcpProtocol.FieldBus

  Public Class IAmResponse

#Region " Attributes "

    <BcpMember(0)> Public NetworkNumber As Integer
    <BcpMember(1)> Public MacAddress As Byte()

    <BcpMember(2)> Public DeviceObjectInstance As Integer
    <BcpMember(3)> Public MaxApduLengthAccepted As Integer
    <BcpMember(4)> Public SegmentationSupported As SegmentationType
    <BcpMember(5)> Public VendorIdentifier As VendorIdentifier

#End Region

  End Class

End Namespace
