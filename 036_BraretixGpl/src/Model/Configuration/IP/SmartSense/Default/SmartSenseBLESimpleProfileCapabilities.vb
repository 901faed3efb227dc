' Describes which feature groups a SmartSense BLE simple profile offers, as eight boolean flags:
' temperature, lights, fan, sunblinds, scenes, actions, HVAC and schedule. It also pairs the
' component with its own XML writer. The flags are created in InitializeProperties and read back
' by name through typed properties, each tagged to be written as inner text, while the inherited
' name is kept out of the XML. The writer class named by the attribute narrows the object it
' writes to this type and accepts this type and any type derived from it.
Namespace Model.Configuration.IP.SmartSense.Default

  ''' <summary>
  ''' The attribute names the writer class defined further down, tying this component to
  ''' DefaultSmartSenseBLESimpleProfileCapabilitiesXmlWriter for XML output.
  ''' </summary>
  <[Shared].ObjectWrite.Xml.ObjectXmlWriter(GetType(Braretix.Gpl.Model.Configuration.IP.SmartSense.Default.DefaultSmartSenseBLESimpleProfileCapabilitiesXmlWriter))>
  Public Class DefaultSmartSenseBLESimpleProfileCapabilities
    Inherits Braretix.Shared.Properties.Component

    Public Sub New()
      MyBase.New()
    End Sub


    Public Sub New(componentName As String)
      MyBase.New(componentName)
    End Sub


#Region "Properties"


    ''' <summary>
    ''' Gets the name property.
    ''' </summary>
    <[Shared].Properties.XmlVisible(False)>
    Public Overrides ReadOnly Property Name As [Shared].Properties.GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property


    ''' <summary>
    ''' Has temperature property
    ''' </summary>
    <[Shared].Properties.XmlRepresentation([Shared].Properties.XmlRepresentation.InnerText)>
    Public ReadOnly Property HasTemperature As [Shared].Properties.GenericProperty(Of Boolean)
      Get
        ' The lookup string must match the name registered in InitializeProperties exactly, and
        ' the same holds for every flag below.
        Return CType(Me.Properties("HasTemperature"), [Shared].Properties.GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Has Lights property
    ''' </summary>
    <[Shared].Properties.XmlRepresentation([Shared].Properties.XmlRepresentation.InnerText)>
    Public ReadOnly Property HasLights As [Shared].Properties.GenericProperty(Of Boolean)
      Get
        Return CType(Me.Properties("HasLights"), [Shared].Properties.GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Has Fan property
    ''' </summary>
    <[Shared].Properties.XmlRepresentation([Shared].Properties.XmlRepresentation.InnerText)>
    Public ReadOnly Property HasFan As [Shared].Properties.GenericProperty(Of Boolean)
      Get
        Return CType(Me.Properties("HasFan"), [Shared].Properties.GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Has Sunblinds property
    ''' </summary>
    <[Shared].Properties.XmlRepresentation([Shared].Properties.XmlRepresentation.InnerText)>
    Public ReadOnly Property HasSunblinds As [Shared].Properties.GenericProperty(Of Boolean)
      Get
        Return CType(Me.Properties("HasSunblinds"), [Shared].Properties.GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Has Scenes property
    ''' </summary>
    <[Shared].Properties.XmlRepresentation([Shared].Properties.XmlRepresentation.InnerText)>
    Public ReadOnly Property HasScenes As [Shared].Properties.GenericProperty(Of Boolean)
      Get
        Return CType(Me.Properties("HasScenes"), [Shared].Properties.GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Has Actions property
    ''' </summary>
    <[Shared].Properties.XmlRepresentation([Shared].Properties.XmlRepresentation.InnerText)>
    Public ReadOnly Property HasActions As [Shared].Properties.GenericProperty(Of Boolean)
      Get
        Return CType(Me.Properties("HasActions"), [Shared].Properties.GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Has HVAC property
    ''' </summary>
    <[Shared].Properties.XmlRepresentation([Shared].Properties.XmlRepresentation.InnerText)>
    Public ReadOnly Property HasHVAC As [Shared].Properties.GenericProperty(Of Boolean)
      Get
        Return CType(Me.Properties("HasHVAC"), [Shared].Properties.GenericProperty(Of Boolean))
      End Get
    End Property

    ''' <summary>
    ''' Has Schedule property
    ''' </summary>
    <[Shared].Properties.XmlRepresentation([Shared].Properties.XmlRepresentation.InnerText)>
    Public ReadOnly Property HasSchedule As [Shared].Properties.GenericProperty(Of Boolean)
      Get
        Return CType(Me.Properties("HasSchedule"), [Shared].Properties.GenericProperty(Of Boolean))
      End Get
    End Property


#End Region

#Region "Construction"

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region


#Region "Overrides"

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' The eight names registered here are the keys the flag properties read, so renaming one
      ' means changing both places.
      Me.AddProperty(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "HasTemperature"))
      Me.AddProperty(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "HasLights"))
      Me.AddProperty(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "HasFan"))
      Me.AddProperty(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "HasSunblinds"))
      Me.AddProperty(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "HasScenes"))
      Me.AddProperty(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "HasActions"))
      Me.AddProperty(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "HasHVAC"))
      Me.AddProperty(New [Shared].Properties.GenericProperty(Of Boolean)(Me, "HasSchedule"))

      Me.Save()
    End Sub

#End Region

  End Class

  Public Class DefaultSmartSenseBLESimpleProfileCapabilitiesXmlWriter
    Inherits Braretix.Shared.Properties.ComponentXmlWriter

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Shadows the base property to give typed access. The getter's CType throws
    ''' InvalidCastException if the base holds an object of another type, and the setter stores the
    ''' value on the base unchanged.
    ''' </summary>
    Public Shadows Property ObjectToWrite() As DefaultSmartSenseBLESimpleProfileCapabilities
      Get
        Return CType(MyBase.ObjectToWrite, DefaultSmartSenseBLESimpleProfileCapabilities)
      End Get
      Set(value As DefaultSmartSenseBLESimpleProfileCapabilities)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' IsAssignableFrom makes the writer accept this class and any subclass, and reject every
      ' other type.
      Return GetType(DefaultSmartSenseBLESimpleProfileCapabilities).IsAssignableFrom(objectType)
    End Function

  End Class

End Namespace
