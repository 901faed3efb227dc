' Defines the XML-mapped message types for starting a remote device discovery. The response is
' read from a StartDiscovery element and adds nothing to the base job-start response. The request
' parameters are written as a Discovery element, hide the inherited Name from XML and add one
' Boolean ForceUpdate flag.
Imports System.ComponentModel
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP
    <XmlElementName("StartDiscovery")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    Public Class BacnetIPRemoteDeviceDiscoveryResponse
        Inherits BacnetIPJobStartResponse

    End Class


    <XmlElementName("Discovery")>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class BacnetIPRemoteDeviceObjectsDiscoveryRequestParameters
        Inherits [Shared].Properties.Component

        <XmlVisible(False)>
        <Operational(False, PropertyOperationState.Reconfigure)>
        Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <DefaultValue(False)>
        Public ReadOnly Property ForceUpdate() As GenericProperty(Of Boolean)
            Get
                Return Properties("ForceUpdate")
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' The key "ForceUpdate" must match the string the ForceUpdate getter looks up, or that
            ' getter finds no property.
            AddProperty(New GenericProperty(Of Boolean)(Me, "ForceUpdate"))
        End Sub

    End Class

End Namespace
