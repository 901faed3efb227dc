' Writes an MBusPoint to XML through ComponentXmlWriter and alters only how each property is
' written. Properties whose OperationalAttribute is false are left out. The point's own Unit
' property is set directly as a node attribute, and all other properties go to the base writer.
' CanWrite accepts MBusPoint and subclasses, and ObjectToWrite gives typed access to the object
' held by the base.
Imports System.Xml
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml

Namespace Model.Configuration.IP.MBus

    Public Class MBusPointXmlWriter
        Inherits ComponentXmlWriter

        Public Shadows Property ObjectToWrite() As MBusPoint
            Get
                Return CType(MyBase.ObjectToWrite, MBusPoint)
            End Get
            Set(value As MBusPoint)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(MBusPoint).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
            Dim attr = prop.GetAttribute(Of OperationalAttribute)()
            ' Properties marked non-operational are skipped, and properties without the attribute
            ' are written.
            If attr Is Nothing OrElse attr.Operational Then
                ' This is a reference comparison, so only the exact property object held in Unit
                ' takes this branch. Other properties that carry a unit are written by the base.
                If prop Is ObjectToWrite.Unit Then

                    ' Unit is stored as an attribute holding the EngineeringUnits member name, not
                    ' its numeric value.
                    Dim unit As String = CType(ObjectToWrite.Unit.Value, EngineeringUnits).ToString()
                    ' The attribute name comes from the property's XML name after normalization,
                    ' and the value is set on the node passed in.
                    XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(XmlAttributeResolver.GetXmlPropertyName(prop)), node, unit)

                Else
                    MyBase.WritePropertyToXmlNode(prop, node)
                End If
            End If

        End Sub
    End Class

End Namespace
