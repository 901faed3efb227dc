Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Configuration.Common.BLE
  ''' <summary>
  ''' Represents a Characteristic value.
  ''' </summary>
  <XmlElementName("Characteristic")>
  <ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))>
  Public Class BLECharacteristic(Of T As IBLEValue)
    Inherits Braretix.Shared.Properties.Component
    Implements IBLECharacteristic

#Region " Properties "
    ''' <summary>
    ''' Component name.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        ' Overridden only to attach the Attribute representation, so the name is written as an XML
        ' attribute.
        Return MyBase.Name
      End Get
    End Property

    Private ReadOnly Property IBLECharacteristic_Id As UInt32 Implements IBLECharacteristic.Id
      Get
        ' The interface view returns the raw UInt32, so callers through IBLECharacteristic do not
        ' need the GenericProperty.
        Return Me.Id.Value
      End Get
    End Property

    ''' <summary>
    '''characteristic Id field.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    Public ReadOnly Property Id As GenericProperty(Of UInt32)
      Get
        Return DirectCast(Properties("Id"), GenericProperty(Of UInt32))
      End Get
    End Property

    Private Property IBLECharacteristic_PropertyFlags As BLECharacteristicPropertyFlags Implements IBLECharacteristic.PropertyFlags
      Get
        Return Me.PropertyFlags.Value
      End Get
      Set(value As BLECharacteristicPropertyFlags)
        ' The interface setter writes through to the PropertyFlags property, so both views always
        ' hold the same value.
        Me.PropertyFlags.Value = value
      End Set
    End Property

    ''' <summary>
    ''' Describes the properties that shall be associated with the Characteristic Value.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    <DefaultValue(BLECharacteristicPropertyFlags.None)>
    Public ReadOnly Property PropertyFlags As GenericProperty(Of BLECharacteristicPropertyFlags)
      Get
        Return DirectCast(Properties("PropertyFlags"), GenericProperty(Of BLECharacteristicPropertyFlags))
      End Get
    End Property

    ''' <summary>
    ''' Stores the Type name fo the value property.
    ''' </summary>
    Public ReadOnly Property ValueType As Type Implements IBLECharacteristic.ValueType
      Get
        ' This is the declared type parameter, not the runtime type of the stored value. The
        ' writer derives dataType from it, so a subclass of T stored in Value still reports T.
        Return GetType(T)
      End Get
    End Property

    Private Property IBLECharacteristic_Value As IBLEValue Implements IBLECharacteristic.Value
      Get
        Return Me.Value.Value
      End Get

      Set(value As IBLEValue)
        ' CType throws InvalidCastException when the given value is not a T.
        Me.Value.Value = CType(value, T)
      End Set
    End Property

    ''' <summary>
    ''' Stores a BLEValue encapsulating the Characteristic Value property.
    ''' </summary>
    <XmlElementName("")>
    Public Overridable ReadOnly Property [Value] As GenericProperty(Of T)
      Get
        ' The property name "Value" is what the writer matches, case-insensitively, to emit the
        ' value attribute. Renaming it changes the XML output.
        Return DirectCast(Properties("Value"), GenericProperty(Of T))
      End Get
    End Property
#End Region

#Region " Construction "
    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    Public Sub New()
      ' An empty name is used, and Id and Value keep their initial values.
      MyBase.New(String.Empty)
    End Sub


    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    ''' <param name="name">The short name.</param>
    ''' <param name="id">The identifier of the characteristic.</param>
    Public Sub New(name As String, id As UInt32)
      MyBase.New(name)
      ' Only Id is set here, so Value keeps its initial value.
      Me.Id.FastSetValue(id)
    End Sub

    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    ''' <param name="name">The short name.</param>
    ''' <param name="id">The identifier of the characteristic.</param>
    ''' <param name="defaultValue">The default value.</param>
    Public Sub New(name As String, id As UInt32, [defaultValue] As T)
      MyBase.New(name)

      Me.Id.FastSetValue(id)
      ' This is the only constructor that sets Value.
      Me.Value.FastSetValue([defaultValue])
    End Sub
#End Region

#Region " Serialization "
    ''' <summary>
    ''' Serialization constructor.
    ''' </summary>
    ''' <param name="info">The serialization information to be used during de-serialization.</param>
    ''' <param name="context">The serialization context to be used during de-serialization.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub
#End Region

#Region " Initialization "
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' These three names must match the keys read by the Id, PropertyFlags and Value getters.
      MyBase.AddProperty(New GenericProperty(Of UInt32)(Me, "Id"))
      MyBase.AddProperty(New GenericProperty(Of BLECharacteristicPropertyFlags)(Me, "PropertyFlags"))
      MyBase.AddProperty(New GenericProperty(Of T)(Me, "Value"))

      ' Runs after all three properties are added, so it covers them.
      Me.Save()
    End Sub
#End Region

#Region " Private Methods "
    Protected Overridable Function GetDataTypeName() As String
      ' Same lookup as BLECharacteristicXmlWriter.GetDataTypeName. It reads XmlElementName on T,
      ' inherited attributes included, and returns empty when the attribute is absent.
      Dim attr = DirectCast(GetType(T).GetCustomAttributes(GetType(XmlElementNameAttribute), True).FirstOrDefault(), XmlElementNameAttribute)
      If attr Is Nothing Then Return String.Empty

      Return attr.Name
    End Function
#End Region
  End Class
End Namespace
