Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Platforms.Common.DeviceTemplates
    ''' <summary>
    ''' Represents the Requirements component.
    ''' </summary>
    Public Class RequirementsComponent
        Inherits DeviceTemplateComponent

#Region " Attributes "

        Private m_Requirements As New List(Of String)

#End Region

#Region " Properties "

        ''' <summary>
        ''' Gets the list of requirements.
        ''' </summary>
        Public ReadOnly Property Requirements() As List(Of String)
            Get
                Return m_Requirements
            End Get
        End Property

#End Region

#Region " Initialization "

        Public Sub New(node As XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)

            ' An absent list attribute gives an empty list. Items are split on commas and trimmed,
            ' blank ones are dropped, and duplicates kept.
            Dim rawList As String = template.TemplateManager.GetAttributeValue("list", node, [String].Empty)
            Dim requirements = rawList.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

            For Each requirement As String In requirements
                If requirement.Trim().Length > 0 Then m_Requirements.Add(requirement.Trim())
            Next
        End Sub

#End Region
    End Class
End Namespace
