Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Tools

Namespace Configuration.Common.BLE

  ''' <summary>
  ''' Element of a BLE Characteristic holding one value of type T. When ValueTag is set, the tag is
  ''' written in place of the value (a template placeholder).
  ''' </summary>
  <ObjectXmlWriter(GetType(BLEValueElementXmlWriter))>
  Public MustInherit Class BLEValueElement(Of T)
    Inherits BLEElement
    Implements IBLEValueElement

    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    Public ReadOnly Property Value As GenericProperty(Of T)
      Get
        Return DirectCast(Properties("Value"), GenericProperty(Of T))
      End Get
    End Property

    <XmlVisible(False)>
    Public ReadOnly Property ValueTag As GenericProperty(Of String)
      Get
        Return DirectCast(Properties("ValueTag"), GenericProperty(Of String))
      End Get
    End Property

    Private ReadOnly Property IBLEValueElement_Value As Object Implements IBLEValueElement.Value
      Get
        Return Value.Value
      End Get
    End Property

    Private ReadOnly Property IBLEValueElement_DefaultValue As Object Implements IBLEValueElement.DefaultValue
      Get
        Return Value.DefaultValue
      End Get
    End Property

    Private ReadOnly Property IBLEValueElement_ValueTag As String Implements IBLEValueElement.ValueTag
      Get
        Return ValueTag.Value
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As T)
      MyBase.New(name, id)

      ' As for BLEValue, the default is attached before the reset and saved as the stored state.
      Value.AddAttribute(New System.ComponentModel.DefaultValueAttribute(defaultValue))
      Value.ResetToDefault()
      Value.Save()
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      AddProperty(New GenericProperty(Of T)(Me, "Value"))
      AddProperty(New GenericProperty(Of String)(Me, "ValueTag"))

      Save()
    End Sub

  End Class

  <XmlElementName("Float")>
  <ObjectXmlWriter(GetType(BLESingleFloatingPointValueElementXmlWriter))>
  Public Class BLESingleFloatingPointValueElement
    Inherits BLEValueElement(Of Single)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer)
      MyBase.New(name, id)
    End Sub

    Public Sub New(ByVal name As String, ByVal id As Integer, ByVal defaultValue As Single)
      MyBase.New(name, id, defaultValue)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Get binary data
    ''' </summary>
    ''' <param name="endianness">Endianness to be used when creating or binding using binary data</param>
    Public Overrides Function GetBinaryData(ByVal endianness As Endianness) As Byte()
      ' Fixed width: always 4 bytes (IEEE 754 single), in the requested byte order.
      Return BinaryConverter.GetBytes(Value.Value, endianness)
    End Function

  End Class

End Namespace
