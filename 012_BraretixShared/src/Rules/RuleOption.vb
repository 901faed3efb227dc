' Abstract base for rule options: an ObjectProperty created either from an explicit name or from
' the "name" attribute of its XML definition node.
Imports System
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Rules

Public MustInherit Class RuleOption
    Inherits ObjectProperty
    Protected Sub New(owner As Object, name As String)
        MyBase.new(owner, name)
    End Sub

    Protected Sub New(owner As Object, xmlNode As XmlNode)
        MyBase.new(owner, XmlTools.GetAttributeValue("name", xmlNode))
    End Sub

End Class

End Namespace
