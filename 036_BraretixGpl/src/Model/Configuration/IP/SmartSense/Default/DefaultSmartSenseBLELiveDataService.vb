' Builds the live-data BLE service from four characteristics: global data, lights, sunblinds and
' custom actions. InitializeProperties creates each one under a fixed name with ids 0 through 3.
' The typed properties fetch those characteristics back by the same names. Initialization then
' uses them to mark every characteristic as Read plus Notify before calling Save.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Runtime.Serialization

Namespace Model.Configuration.IP.SmartSense.Default

  ''' <summary>
  ''' Default BLE Live Data service for the SmartSense BLE devices.
  ''' </summary>
  <ObjectXmlWriter(GetType(BLEServiceXmlWriter))> _
  Public Class DefaultSmartSenseBLELiveDataService
    Inherits BLEService

#Region "Public properties"
    ''' <summary>
    ''' Each getter finds its characteristic by the name given in InitializeProperties and converts
    ''' it to the declared type. "BlindsLiveData" backs the Sunblinds property, so the strings must
    ''' stay paired with the Add calls.
    ''' </summary>
    Public ReadOnly Property GlobalLiveDataCharacteristic As DefaultSmartSenseBLEGlobalLiveDataCharacteristic
      Get
        Return Me.Characteristics.Value("GlobalLiveData")
      End Get
    End Property

    Public ReadOnly Property LightsLiveDataCharacteristic As DefaultSmartSenseBLELightsLiveDataCharacteristic
      Get
        Return Me.Characteristics.Value("LightsLiveData")
      End Get
    End Property

    Public ReadOnly Property SunblindsLiveDataCharacteristic As DefaultSmartSenseBLESunblindsLiveDataCharacteristic
      Get
        Return Me.Characteristics.Value("BlindsLiveData")
      End Get
    End Property

    Public ReadOnly Property CustomActionsLiveDataCharacteristic As DefaultSmartSenseBLECustomActionsLiveDataCharacteristic
      Get
        Return Me.Characteristics.Value("CustomActionsLiveData")
      End Get
    End Property

#End Region

#Region "Construction"
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As UInteger)
      MyBase.New(name, id)
    End Sub

    ''' <summary>
    ''' Deserialization constructor; the characteristics are restored through the base class from
    ''' the supplied SerializationInfo.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Create characteristics
      Me.Characteristics.Value.Add(New DefaultSmartSenseBLEGlobalLiveDataCharacteristic("GlobalLiveData", 0))
      Me.Characteristics.Value.Add(New DefaultSmartSenseBLELightsLiveDataCharacteristic("LightsLiveData", 1))
      Me.Characteristics.Value.Add(New DefaultSmartSenseBLESunblindsLiveDataCharacteristic("BlindsLiveData", 2))
      Me.Characteristics.Value.Add(New DefaultSmartSenseBLECustomActionsLiveDataCharacteristic("CustomActionsLiveData", 3))
      ' Setting the flags must follow the four Add calls, since each property finds its
      ' characteristic by name. Adding two enum members yields their underlying integer, so CType
      ' turns the sum back into the flags type.
      Me.GlobalLiveDataCharacteristic.PropertyFlags.Value = CType(BLECharacteristicPropertyFlags.Read + BLECharacteristicPropertyFlags.Notify, BLECharacteristicPropertyFlags)
      Me.LightsLiveDataCharacteristic.PropertyFlags.Value = CType(BLECharacteristicPropertyFlags.Read + BLECharacteristicPropertyFlags.Notify, BLECharacteristicPropertyFlags)
      Me.SunblindsLiveDataCharacteristic.PropertyFlags.Value = CType(BLECharacteristicPropertyFlags.Read + BLECharacteristicPropertyFlags.Notify, BLECharacteristicPropertyFlags)
      Me.CustomActionsLiveDataCharacteristic.PropertyFlags.Value = CType(BLECharacteristicPropertyFlags.Read + BLECharacteristicPropertyFlags.Notify, BLECharacteristicPropertyFlags)

      ' Save runs last, after all four characteristics have been added and given their flags.
      Me.Save()
    End Sub

#End Region

  End Class

End Namespace
