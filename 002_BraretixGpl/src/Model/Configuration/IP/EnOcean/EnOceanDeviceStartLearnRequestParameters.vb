Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.EnOcean
    ''' <summary>
    ''' Written to XML as a "Learn" element by ComponentXmlWriter.
    ''' </summary>
    <ObjectXmlWriter(GetType(ComponentXmlWriter)), XmlElementName("Learn")>
    Public Class EnOceanDeviceStartLearnRequestParameters : Inherits Component


        ''' <summary>
        ''' Override the initialization of the properties of this component.
        ''' Inheriting classes must override this method to declare their own properties and delegated properties.
        ''' These properties and delegated properties will be bound to the component sub-properties upon creation of this component.
        ''' This component also expose the list of properties it is composed of.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            Me.Name.Value = "Learn Parameters"
            Me.Name.Save()
            ' The key "DeviceType" must match the lookup in the DeviceType property; a mismatch
            ' breaks that getter.
            AddProperty(New GenericProperty(Of Integer)(Me, "DeviceType"))
        End Sub

        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' The XML element is lowercase "deviceType", unlike the property key.
        ''' </summary>
        <ComponentModel.DisplayName("DeviceType")>
        <XmlElementName("deviceType")>
        Public ReadOnly Property DeviceType As GenericProperty(Of Integer)
            Get
                Return CType(Properties("DeviceType"), GenericProperty(Of Integer))
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to attach these attributes, hiding Name from operation and XML output.
        ''' </summary>
        <Operational(False, PropertyOperationState.Hidden)>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property
    End Class


End Namespace
