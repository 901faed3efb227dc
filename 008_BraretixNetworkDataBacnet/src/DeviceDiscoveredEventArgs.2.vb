Imports Braretix.Network.Data.Common.BacnetProtocol
Imports Braretix.Network.Data.Common.BacnetProtocol.v1.Application


''' <summary>
''' Event argument for the <see cref="ObjectDiscoveryManager.DeviceDiscovered" /> event.
''' </summary>
Public Class DeviceDiscoveredEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Get the number of objects in the remote device.
    ''' </summary>
    ''' <value>The number of objects in the remote device.</value>
    ''' <remarks>This property maps directly with the `Object_List` property of the remote device.</remarks>
    Public Property ObjectsCount As Integer

    ''' <summary>
    ''' Filled from the I-Have answer first. With MacAddress, it addresses the
    ''' ReadPropertyMultiple request that fills the other properties.
    ''' </summary>
    Public Property NetworkNumber As Integer

    ''' <summary>
    ''' The properties below stay at their defaults (0 or Nothing) when the device read fails or
    ''' the device returns an error for that property, and the event is still raised.
    ''' ObjectsCount comes from Object_List array index 0, which in BACnet holds the element
    ''' count rather than the list itself.
    ''' </summary>
    Public Property MacAddress As Byte()

    ''' <summary>
    ''' Get the BACnet object indentifier (Only the instance part is valid).
    ''' </summary>
    ''' <value>The object identifier.</value>
    Public Property DeviceObjectInstance() As Integer

    ''' <summary>
    ''' Get the maximum Application Protocol Data Unit (APDU) accepted.
    ''' </summary>
    ''' <value>The maximum APDU size accepted by the device.</value>
    ''' <remarks>This property maps to the property `Max_Apdu_Length_Accepted` of the device.</remarks>
    Public Property MaxApduLengthAccepted() As Integer

    ''' <summary>
    ''' Get or sets the model name.
    ''' </summary>
    ''' <value>The name of the model of the device.</value>
    ''' <remarks>This property is mapped to the device property `Model_Name`.</remarks>
    Public Property ModelName() As String

    ''' <summary>
    ''' Get the segmentaiton supported.
    ''' </summary>
    ''' <value>Identifies the BACnet capability of supporting the segmentation of messages.</value>
    ''' <remarks>This property maps directly with the `Segmentation_Supported` property of the remote device.</remarks>
    Public Property SegmentationSupported() As SegmentationType

    ''' <summary>
    ''' Get the vendor's unique identifier.
    ''' </summary>
    ''' <value>A constant value indicating the manufacturer of the remote device.</value>
    ''' <remarks>This property is mapped to the property `Vendor_Identifier` of the remote device.</remarks>
    Public Property VendorIdentifier() As VendorIdentifier

    ''' <summary>
    ''' Gets or sets the name of the device.
    ''' </summary>
    ''' <value>The name of the device.</value>
    ''' <remarks>The device name must be unique within the BACnet internetwork. This may be a user configurable property of the device. It
    ''' is obtained by reading the `Object_Name` property of the device's Device Object. </remarks>
    Public Property DeviceName() As String

End Class
