Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
''' <summary>
''' Writes a network value resource to XML, showing each setting only when it applies to the value's
''' direction, read method and device use.
''' </summary>
Public Class BacnetIPNetworkValueResourceXmlWriter
    Inherits IPResourceXmlWriter

    Public Overloads Property ObjectToWrite() As BacnetIPNetworkValueResource
        Get
            Return CType(MyBase.ObjectToWrite, BacnetIPNetworkValueResource)
        End Get
        Set(value As BacnetIPNetworkValueResource)
            MyBase.ObjectToWrite = value
        End Set
    End Property

    ''' <summary>
    ''' Subclasses of BacnetIPNetworkValueResource are accepted as well, since the check is
    ''' assignability rather than exact type.
    ''' </summary>
    Public Overrides Function CanWrite(objectType As Type) As Boolean
        Return (GetType(BacnetIPNetworkValueResource).IsAssignableFrom(objectType))
    End Function

    Protected Overrides Sub BeginWriteToXmlNode(rootNode As XmlNode)
        ' Read properties are shown only for a remote device read direction.
        Dim displayReadProperties As Boolean = (ObjectToWrite.IsUsingRemoteDevice AndAlso (ObjectToWrite.Direction And BacnetIPNetworkValueDirection.Read) = BacnetIPNetworkValueDirection.Read)
        ' Direction is tested as a bit flag, so a value that both reads and writes still shows
        ' DataType.
        ObjectToWrite.DataType.AddAttribute(New XmlVisibleAttribute((ObjectToWrite.Direction And BacnetIPNetworkValueDirection.Write) = BacnetIPNetworkValueDirection.Write))
        ObjectToWrite.ReadMethod.AddAttribute(New XmlVisibleAttribute(displayReadProperties))
        ' COV settings apply only to a read that subscribes, so both conditions must hold.
        ObjectToWrite.ConfirmedCov.AddAttribute(New XmlVisibleAttribute(displayReadProperties AndAlso ObjectToWrite.ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV))
        ObjectToWrite.CovSubscriptionTime.AddAttribute(New XmlVisibleAttribute(displayReadProperties AndAlso ObjectToWrite.ReadMethod.Value = BacnetIPNetworkValueReadMethod.SubscribeCOV))
        ' UpdateInterval depends only on the remote device, whatever the direction.
        ObjectToWrite.UpdateInterval.AddAttribute(New XmlVisibleAttribute(ObjectToWrite.IsUsingRemoteDevice))
        ' MaxReceiveTime is hidden whenever the read method's underlying value is 0.
        ObjectToWrite.MaxReceiveTime.AddAttribute(New XmlVisibleAttribute(displayReadProperties AndAlso CInt(ObjectToWrite.ReadMethod.Value) <> 0))
        ObjectToWrite.DefaultValue.AddAttribute(New XmlVisibleAttribute(displayReadProperties))

        ' valeur par défaut
        ObjectToWrite.Target.Value.UseLocalDevice.Value = ObjectToWrite.IsUsingLocalDevice
    End Sub

    Protected Overrides Sub EndWriteToXmlNode(rootNode As XmlNode)
        ' Every visibility attribute added in BeginWriteToXmlNode is removed after the base write,
        ' so the properties do not keep them once this write ends.
        MyBase.EndWriteToXmlNode(rootNode)

        ' Restau xml visibility
        ObjectToWrite.DataType.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.ReadMethod.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.ConfirmedCov.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.CovSubscriptionTime.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.UpdateInterval.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.MaxReceiveTime.RemoveAttribute(GetType(XmlVisibleAttribute))
        ObjectToWrite.DefaultValue.RemoveAttribute(GetType(XmlVisibleAttribute))
    End Sub

    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
        MyBase.WriteVirtualPropertiesToXmlNode(node)

        ' Write sub tag that refers to the broadcast of BOs with PV for object identifier for BACnet broadcast management.
        ' -> Only for Targets => Any Devices => "Receive Broadcast" Input Values
        If ObjectToWrite.UseAnyDevices.Value AndAlso ObjectToWrite.Operation.Value = BacnetIPNetworkValueOperation.ReadRemoteProperty AndAlso
           ObjectToWrite.ReadMethod.Value = BacnetIPNetworkValueReadMethod.ReceiveBroadcast Then
            ' Searches one element level below node; when no Target/DeviceIdentifier is found,
            ' nothing is written.
            Dim broadcastReceiving As XmlNode = node.SelectSingleNode(String.Concat("child::*", "/child::Target/DeviceIdentifier"))
            If broadcastReceiving IsNot Nothing Then
                ' 2 ^ 22 - 1 is 4194303, the largest 22-bit BACnet instance number, so the text
                ' becomes "Device,4194303".
                broadcastReceiving.InnerText = String.Format("{0},{1}", "Device", (2 ^ 22 - 1).ToString())
            End If
        End If

        ' The ObjectName is used to define the local object (in SYS) to be copied to the local TML.
        ' In the CNA tree we display the local resource index in lieu of the ObjectName (read only by CNA).
        ' In the CNA attributes tab for local resource we enable the Remote Device clipboard column. Again, we display the local resource index.
        ' In the CNA attributes tab for remote resource, we read the ObjectName (child node ObjectDisplayName from the Configuration parent node).
        ' Override the ObjectName with the Object Display Name corresponding to the Name Of Alias in the SYS when on Remote resource (copied locally).
        If ObjectToWrite.IsOwnedByRemoteDevice Then
            ' "//Configuration" is searched from the document root, so it finds the first
            ' Configuration element anywhere in the document, not only under node.
            XmlTools.WriteElementValueFromPath(node.SelectSingleNode("//Configuration"), "ObjectDisplayName", ObjectToWrite.ObjectName.Value)
        End If
    End Sub
End Class
End Namespace
