' Serializes a Modbus point and overrides how some of its properties are written. When the point
' has no scaling, Scale, Offset and both unit properties are written as fixed attribute values
' instead of their current values. The resource reference is written as a nested object, and only
' when the point allows one. Every other property goes through the base component writer. Type
' names are resolved against the executing assembly.
Imports System.Reflection
Imports System.Xml
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Info

Namespace Configuration.IP

  ''' <summary>
  '''   Serializes a <see cref="IPModbusPoint"/>
  ''' </summary>
  Public Class IPModbusPointXmlWriter
    Inherits ComponentXmlWriter

    Public Property ObjectToWrite() As IPModbusPoint
      Get
        Return CType(MyBase.ObjectToWrite, IPModbusPoint)
      End Get
      Set(ByVal value As IPModbusPoint)
        MyBase.ObjectToWrite = value
      End Set
    End Property

#Region "Base interface"

    ''' <summary>
    ''' A new resolver is built on each read of this property, bound to the assembly that contains
    ''' this writer.
    ''' </summary>
    Protected Overloads Overrides ReadOnly Property DefaultXmlTypeNameResolver() As XmlTypeNameResolver
      Get
        Return New XmlTypeNameResolver(Assembly.GetExecutingAssembly)
      End Get
    End Property

    Public Overrides Function CanWrite(ByVal objectType As Type) As Boolean
      Return GetType(IPModbusPoint).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
      ' ignore certain properties that are removed (so defaults are not saved)
      If Not ObjectToWrite.IsScalingAvailable Then
        ' Select Case True runs the first case whose condition holds; Is compares references, so
        ' only these exact property instances match.
        Select Case True

          Case prop Is ObjectToWrite.Scale
            ' Written as 1 whatever Scale holds, and the return skips the base writer.
            XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(Me.XmlAttributeResolver.GetXmlPropertyName(prop)), node, "1")
            Return

          Case prop Is ObjectToWrite.Offset
            ' Written as 0 whatever Offset holds.
            XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(Me.XmlAttributeResolver.GetXmlPropertyName(prop)), node, "0")
            Return

          Case prop Is ObjectToWrite.DataUnits,
               prop Is ObjectToWrite.ValueUnits
            ' Both unit properties are written as EngineeringUnits.None.
            XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(Me.XmlAttributeResolver.GetXmlPropertyName(prop)), node, EngineeringUnits.None.ToString)
            Return

        End Select
      End If

      ' The reference is written through ObjectXmlHelper as a nested object with the writer
      ' resolver, not as an attribute. When it is not available, nothing is written for it.
      If prop Is ObjectToWrite.ResourceReference Then

        If ObjectToWrite.IsResourceReferenceAvailable Then
          ObjectXmlHelper.WriteToXmlNode(ObjectToWrite.ResourceReference.Value, node, False, Me.WriterResolver)
        End If

      Else
        MyBase.WritePropertyToXmlNode(prop, node)
      End If
    End Sub


#End Region

  End Class

End Namespace
