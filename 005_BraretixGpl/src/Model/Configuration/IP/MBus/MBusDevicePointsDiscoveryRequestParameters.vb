' Component holding the parameters of an M-Bus points discovery request, serialized as a Discovery
' element by its dedicated writer; its one added property is the application reset subcode.
Imports System.ComponentModel
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.MBus

    <XmlElementName("Discovery")>
    <ObjectXmlWriter(GetType(MBusDevicePointsDiscoveryRequestParametersXmlWriter))>
    Public Class MBusDevicePointsDiscoveryRequestParameters
        Inherits Braretix.Shared.Properties.Component

        ''' <summary>
        ''' Overridden only to attach attributes that keep the name out of the XML and mark its
        ''' operation state automatic.
        ''' </summary>
        <Operational(False, PropertyOperationState.Automatic)>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As Braretix.Shared.Properties.GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <DisplayName("Application Reset Subcode")>
        <ValueRepresentation(ValueRepresentation.DefaultRawValue)>
        Public Overridable ReadOnly Property AppResetSubCode As GenericProperty(Of MBusDeviceDiscoveryApplicationResetSubCode)
            Get
                ' The key must match the name registered in InitializeProperties, or this lookup
                ' no longer finds the property.
                Return CType(Properties("AppResetSubCode"), GenericProperty(Of MBusDeviceDiscoveryApplicationResetSubCode))
            End Get
        End Property


        Protected Overrides Sub InitializeProperties()
            ' The base call comes first so the inherited Name property exists before its value is
            ' set.
            MyBase.InitializeProperties()
            Name.Value = "Points Discovery Parameters"
            Name.Save()
            AddProperty(New GenericProperty(Of MBusDeviceDiscoveryApplicationResetSubCode)(Me, "AppResetSubCode"))
        End Sub

    End Class

End Namespace
