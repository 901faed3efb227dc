' Writes BLE value elements as components, with one exception: a non-empty ValueTag replaces the
' value property's normal output with a value attribute holding the tag. The per-type element
' writers in this namespace inherit this unchanged.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports System
Imports System.Xml

Namespace Configuration.Common.BLE
  Public Class BLEValueElementXmlWriter
    Inherits BLEElementXmlWriter

    Public Overloads Property ObjectToWrite As IBLEValueElement
      Get
        Return DirectCast(MyBase.ObjectToWrite, IBLEValueElement)
      End Get
      Set(value As IBLEValueElement)
        MyBase.ObjectToWrite = DirectCast(value, Component)
      End Set
    End Property

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(IBLEValueElement).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
      Dim rEqual As Boolean = True
      ' Both tests must hold. When ValueTag is empty or Nothing, the base writer emits value as
      ' usual.
      If rEqual = String.Equals(prop.Name, "value", StringComparison.CurrentCultureIgnoreCase) AndAlso Not String.IsNullOrEmpty(ObjectToWrite.ValueTag) Then
        XmlTools.SetAttributeValue("value", node, ObjectToWrite.ValueTag)
        Return
      End If
      MyBase.WritePropertyToXmlNode(prop, node)
    End Sub
  End Class
End Namespace
