' Writes BLE characteristics to XML with the shared ComponentXmlWriter logic and changes only how
' the Value property is written. For that property it records the value class's XML element name
' as a dataType attribute. Simple data is then written as a value attribute, while lists and
' property containers go to the base writer. The resolver override lets the base writer resolve
' type names from this assembly.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System
Imports System.Reflection
Imports System.Xml

Namespace Configuration.Common.BLE
  Public Class BLECharacteristicXmlWriter
    Inherits ComponentXmlWriter

    ''' <summary>
    ''' Gives typed access to the base object. The setter needs an IBLECharacteristic that is also a
    ''' Component, or DirectCast throws.
    ''' </summary>
    Public Overloads Property ObjectToWrite As IBLECharacteristic
      Get
        Return DirectCast(MyBase.ObjectToWrite, IBLECharacteristic)
      End Get
      Set(value As IBLECharacteristic)
        MyBase.ObjectToWrite = DirectCast(value, Component)
      End Set
    End Property

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
      Get
        Dim resolver = MyBase.DefaultXmlTypeNameResolver
        If resolver Is Nothing Then
          resolver = New XmlTypeNameResolver
        End If
        resolver.ReadFromAssembly(Assembly.GetExecutingAssembly)
        Return resolver
      End Get
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(IBLECharacteristic).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
      Dim rEqual As Boolean = True
      ' rEqual is always True, so this only tests whether the property is named value, ignoring
      ' case. Example: a characteristic whose value class is BLEUnsignedInt8Value gets
      ' dataType="UInt8".
      If rEqual = String.Equals(prop.Name, "value", StringComparison.CurrentCultureIgnoreCase) Then
        'this is more the type of the object than the type of the property (dataType is used by ObjectPropertyWrite to update the value type)
        XmlTools.SetAttributeValue("dataType", node, GetDataTypeName)
        'do not store struct elements (ie IBLEStructuredValueElement which can be IList or IObjectPropertyContainer (a class)) as attribute
        If Not (TypeOf ObjectToWrite.Value.Data Is IObjectPropertyContainer OrElse TypeOf ObjectToWrite.Value.Data Is IList) Then
          ' Returning here skips the base writer, so simple data is written once, as an attribute.
          XmlTools.SetAttributeValue("value", node, ObjectToWrite.Value.Data.ToString)
          Return
        End If
      End If

      MyBase.WritePropertyToXmlNode(prop, node)
    End Sub

    Protected Overridable Function GetDataTypeName() As String
      Dim attr = DirectCast(ObjectToWrite.ValueType.GetCustomAttributes(GetType(XmlElementNameAttribute), True).FirstOrDefault(), XmlElementNameAttribute)
      If attr Is Nothing Then Return String.Empty

      Return attr.Name
    End Function
  End Class
End Namespace
