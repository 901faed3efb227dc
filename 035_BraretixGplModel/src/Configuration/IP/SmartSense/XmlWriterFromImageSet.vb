' Serializes a SmartSense image set to XML. The set writer puts id and name attributes on an
' ImageSet element. It then passes each member to ObjectXmlHelper.WriteToXmlNode with
' createContainerNode set to True. The member writer, given True, appends a Member element and
' sets value and text attributes on it.
Imports Braretix.Shared.ObjectWrite.Xml
Imports System.Xml
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense

    Public Class SmartSenseImageSetMemberXmlWriter
        Inherits GenericXmlWriter(Of SmartSenseImageSetMember)

		Protected Overrides Function InternalWriteToXmlNode(ByVal node As XmlNode, ByVal createContainerNode As Boolean) As XmlNode
			' When createContainerNode is False the attributes go directly onto the node passed in
			' rather than onto a new Member child.
			Dim xmlNodeToFill As XmlNode = If(createContainerNode, XmlTools.AppendElement(node, "Member"), node)

			XmlTools.SetAttributeValue("value", xmlNodeToFill, ObjectToWrite.Value)
			XmlTools.SetAttributeValue("text", xmlNodeToFill, ObjectToWrite.Text)

			Return node
		End Function
	End Class

    Public Class SmartSenseImageSetXmlWriter
        Inherits GenericXmlWriter(Of SmartSenseImageSet)

		Protected Overrides Function InternalWriteToXmlNode(ByVal node As XmlNode, ByVal createContainerNode As Boolean) As XmlNode
			Dim xmlNodeToFill As XmlNode = If(createContainerNode, XmlTools.AppendElement(node, "ImageSet"), node)

			XmlTools.SetAttributeValue("id", xmlNodeToFill, ObjectToWrite.Id)
			XmlTools.SetAttributeValue("name", xmlNodeToFill, ObjectToWrite.Name)

			' Members are written in the order of the Members collection, each beneath the
			' ImageSet element, or beneath the given node when no container was created.
			For Each member As SmartSenseImageSetMember In ObjectToWrite.Members
				ObjectXmlHelper.WriteToXmlNode(member, xmlNodeToFill, True)
			Next

			Return node
		End Function

	End Class
End Namespace
