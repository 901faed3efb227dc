' Defines the live-data layout for lights and sunblinds. It has a characteristic that carries a
' lights structure, two structured values that hold global readings plus a group list, and two
' group elements that each describe one lights or sunblind group. Each class fills its element
' collection in InitializeProperties, adding every element under a string key, and then calls
' Save. Its read-only properties fetch those elements back by the same key, so the key strings tie
' the getters to the initialization.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Runtime.Serialization

Namespace Model.Configuration.IP.SmartSense.Default

#Region "Ligts store"
  ''' <summary>
  ''' Characteristic whose value is a DefaultSmartSenseBLELightsLiveData; the name and id given to
  ''' the second constructor are handed unchanged to the base class.
  ''' </summary>
  <ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))> _
  Public Class DefaultSmartSenseBLELightsLiveDataCharacteristic
    Inherits BLECharacteristic(Of DefaultSmartSenseBLELightsLiveData)

#Region "Construction"
    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As UInteger)
      MyBase.New(name, id)
    End Sub

    ''' <summary>
    ''' Deserialization constructor in the standard .NET pattern; all state is read through the base
    ''' class from the supplied SerializationInfo.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' The base initialization runs first, and Save is called only after the value has been
    ''' replaced, so the saved state already holds the lights structure.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Gives the characteristic a newly built lights structure as its value.
      Me.Value.FastSetValue(New DefaultSmartSenseBLELightsLiveData())

      Me.Save()
    End Sub
#End Region
  End Class

  <ObjectXmlWriter(GetType(BLEStructuredValueXmlWriter))> _
  Public Class DefaultSmartSenseBLELightsLiveData
    Inherits BLEStructuredValue

#Region "Public properties"
    ''' <summary>
    ''' Each getter looks up its element by the key used in InitializeProperties and converts it to
    ''' the declared type, so the element stored under that key must be of that type, and a key
    ''' renamed in only one place breaks the lookup.
    ''' </summary>
    Public ReadOnly Property GlobalLightsIntensity As BLESingleFloatingPointValueElement
      Get
        Return Me.Data.Value("GlobalLightsIntensity")
      End Get
    End Property

    Public ReadOnly Property GlobalLightsIntensityFeedback As BLESingleFloatingPointValueElement
      Get
        Return Me.Data.Value("GlobalLightsIntensityFeedback")
      End Get
    End Property

    ''' <summary>
    ''' The property is named Groups but reads the key "LightGroupCollection"; the key string is
    ''' what must match InitializeProperties.
    ''' </summary>
    Public ReadOnly Property Groups As BLEListElement
      Get
        Return Me.Data.Value("LightGroupCollection")
      End Get
    End Property

#End Region

#Region "Construction"
    Public Sub New()
      MyBase.New()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' The base initialization runs before any element is added, and Save follows only once all
    ''' three elements are registered.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      'Target the elements
      Me.Data.Value.Add(New BLESingleFloatingPointValueElement("GlobalLightsIntensity", 0, Single.NaN))
      Me.Data.Value.Add(New BLESingleFloatingPointValueElement("GlobalLightsIntensityFeedback", 0, Single.NaN))
      Me.Data.Value.Add(New BLEListElement("LightGroupCollection", 0) With {.ElementsBinarySizeRepresentation = BLEBinaryCollectionSizeRepresentation.None})

      Me.Save()
    End Sub
#End Region
  End Class

  <ObjectXmlWriter(GetType(BLEStructuredValueXmlWriter))> _
  Public Class DefaultSmartSenseBLESunblindsLiveData
    Inherits BLEStructuredValue

#Region "Public properties"
    ''' <summary>
    ''' Property names say Sunblind while the keys say Blind (GlobalSunblindLevel reads
    ''' "GlobalBlindLevel"), so keep the key strings, not the property names, in step with
    ''' InitializeProperties.
    ''' </summary>
    Public ReadOnly Property GlobalSunblindLevel As BLESingleFloatingPointValueElement
      Get
        Return Me.Data.Value("GlobalBlindLevel")
      End Get
    End Property

    Public ReadOnly Property GlobalSunblindLevelFeedback As BLESingleFloatingPointValueElement
      Get
        Return Me.Data.Value("GlobalBlindLevelFeedback")
      End Get
    End Property

    Public ReadOnly Property GlobalSunblindRotation As BLESingleFloatingPointValueElement
      Get
        Return Me.Data.Value("GlobalBlindRotation")
      End Get
    End Property

    Public ReadOnly Property GlobalSunblindRotationFeedback As BLESingleFloatingPointValueElement
      Get
        Return Me.Data.Value("GlobalBlindRotationFeedback")
      End Get
    End Property

    Public ReadOnly Property Groups As BLEListElement
      Get
        Return Me.Data.Value("BlindGroupCollection")
      End Get
    End Property

#End Region

#Region "Construction"
    Public Sub New()
      MyBase.New()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Registers four single-precision readings, each value paired with a feedback reading, then
    ''' the group list under "BlindGroupCollection".
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      'Target the elements
      Me.Data.Value.Add(New BLESingleFloatingPointValueElement("GlobalBlindLevel", 0, Single.NaN))
      Me.Data.Value.Add(New BLESingleFloatingPointValueElement("GlobalBlindLevelFeedback", 0, Single.NaN))
      Me.Data.Value.Add(New BLESingleFloatingPointValueElement("GlobalBlindRotation", 0, Single.NaN))
      Me.Data.Value.Add(New BLESingleFloatingPointValueElement("GlobalBlindRotationFeedback", 0, Single.NaN))
      Me.Data.Value.Add(New BLEListElement("BlindGroupCollection", 0) With {.ElementsBinarySizeRepresentation = BLEBinaryCollectionSizeRepresentation.None})

      Me.Save()
    End Sub
#End Region

  End Class

  ''' <summary>
  ''' One sunblind group entry, whose readings live in Elements rather than Data; its four getters
  ''' use the same Blind keys added below.
  ''' </summary>
  <ObjectXmlWriter(GetType(BLEGroupElementXmlWriter))> _
  Public Class DefaultSmartSenseBLESunblindGroupLiveData
    Inherits BLEGroupElement

#Region "Public properties"
    Public ReadOnly Property SunblindLevel As BLESingleFloatingPointValueElement
      Get
        Return Me.Elements.Value("BlindLevel")
      End Get
    End Property

    Public ReadOnly Property SunblindLevelFeedback As BLESingleFloatingPointValueElement
      Get
        Return Me.Elements.Value("BlindLevelFeedback")
      End Get
    End Property

    Public ReadOnly Property SunblindRotation As BLESingleFloatingPointValueElement
      Get
        Return Me.Elements.Value("BlindRotation")
      End Get
    End Property

    Public ReadOnly Property SunblindRotationFeedback As BLESingleFloatingPointValueElement
      Get
        Return Me.Elements.Value("BlindRotationFeedback")
      End Get
    End Property

#End Region

#Region "Construction"
    Public Sub New()
      ' The literal 00000001 is just 1; the leading zeros do not change the id passed to the base
      ' with the name "BlindGroup".
      MyBase.New("BlindGroup", 00000001)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      'Target the elements
      Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("BlindLevel", 0, Single.NaN))
      Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("BlindLevelFeedback", 4, Single.NaN))
      Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("BlindRotation", 8, Single.NaN))
      Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("BlindRotationFeedback", 12, Single.NaN))

      Me.Save()
    End Sub
#End Region

  End Class

  ''' <summary>
  ''' One lights group entry with two single-precision readings and an Int32 colour element, all
  ''' looked up by the keys added in InitializeProperties.
  ''' </summary>
  <ObjectXmlWriter(GetType(BLEGroupElementXmlWriter))> _
  Public Class DefaultSmartSenseBLELightGroupLiveData
    Inherits BLEGroupElement

#Region "Public properties"
    Public ReadOnly Property LightIntensity As BLESingleFloatingPointValueElement
      Get
        Return Me.Elements.Value("LightIntensity")
      End Get
    End Property

    Public ReadOnly Property LightIntensityFeedback As BLESingleFloatingPointValueElement
      Get
        Return Me.Elements.Value("LightIntensityFeedback")
      End Get
    End Property

    Public ReadOnly Property LightColor As BLESignedInt32ValueElement
      Get
        Return Me.Elements.Value("LightColor")
      End Get
    End Property

#End Region

#Region "Construction"
    Public Sub New()
      ' Passes the name "LightGroup" and the id 1 to the base; the leading zeros have no effect.
      MyBase.New("LightGroup", 00000001)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      'Target the elements
      Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("LightIntensity", 0, Single.NaN))
      Me.Elements.Value.Add(New BLESingleFloatingPointValueElement("LightIntensityFeedback", 0, Single.NaN))
      ' In Visual Basic &HFFFFFFFF is an Integer literal, so the value passed here is -1, with all
      ' 32 bits set.
      Me.Elements.Value.Add(New BLESignedInt32ValueElement("LightColor", &HFFFFFFFF))

      Me.Save()
    End Sub
#End Region
  End Class

#End Region

End Namespace
