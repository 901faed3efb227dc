' Builds a module input description from one XML node: the constructor reads the name and typeId
' attributes and wraps each matching child element in a LightAndSunblindPropertyInfo, after which
' the ReadOnly fields keep the name, type and list reference fixed. A separate attribute class
' tags code elements with SmartVueInputType values.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.L3Pro.Ui
Imports Braretix.Shared.Xml

Namespace Configuration.Common
    Public Class ModuleInputInfo
        ''' <summary>
        ''' Returns the same list instance the constructor filled, so items a caller adds or removes
        ''' are seen by every later reader.
        ''' </summary>
        Public ReadOnly Property ModuleInputProperties As List(Of LightAndSunblindPropertyInfo)
            Get
                Return m_ModuleInputProperties
            End Get
        End Property

        ''' <summary>
        ''' Created empty at declaration, so a node without property children still yields an empty
        ''' list rather than Nothing.
        ''' </summary>
        Private ReadOnly m_ModuleInputProperties As List(Of LightAndSunblindPropertyInfo) = New List(Of LightAndSunblindPropertyInfo)

        Public ReadOnly Property Name As String
            Get
                Return m_Name
            End Get
        End Property

        Private ReadOnly m_Name As String

        Public ReadOnly Property TypeId As Integer
            Get
                Return m_TypeId
            End Get
        End Property

        Private ReadOnly m_TypeId As Integer

        ''' <summary>
        ''' A missing name gives String.Empty, and a missing typeId gives 0. A non-numeric typeId
        ''' makes CInt throw.
        ''' </summary>
        Public Sub New(node As XmlNode)
            m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
            ' Example: typeId="12" gives 12, and CInt rounds "2.5" to 2 by banker's rounding.
            m_TypeId = CInt(XmlTools.GetAttributeValue("typeId", node, "0"))

            ' Takes both UserProperty and SystemProperty children, in document order.
            Dim userPropertyNodes As XmlNodeList = node.SelectNodes("UserProperty|SystemProperty")

            ' The relative path matches only direct children of the node, not deeper descendants.
            For Each propertyNode As XmlNode In userPropertyNodes
                m_ModuleInputProperties.Add(New LightAndSunblindPropertyInfo(propertyNode))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' AllowMultiple lets one target list several supported input types.
    ''' </summary>
    <AttributeUsage(AttributeTargets.All, AllowMultiple:=True)>
    Public Class SupportedSmartVueInputTypeAttribute
        Inherits Attribute

        Public ReadOnly Property InputType As SmartVueInputType
            Get
                Return m_InputType
            End Get
        End Property

        Private ReadOnly m_InputType As SmartVueInputType

        ''' <summary>
        ''' Each applied instance stores its own value, which InputType reads back unchanged.
        ''' </summary>
        Public Sub New(inputType As SmartVueInputType)
            m_InputType = inputType
        End Sub
    End Class

End Namespace
