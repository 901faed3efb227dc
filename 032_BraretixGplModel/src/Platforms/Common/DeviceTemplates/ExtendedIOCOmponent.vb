' Builds an ExtendedIO description from one template XML element: the constructor reads the input
' and output counts and a main device name, then wraps each Module child element in an
' ExtendedIOModule kept in document order. Callers read the counts through the properties and
' fetch modules by position with GetExtendedIOModule, which is the only way to reach the module
' list.
Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports Braretix.Shared.Xml
Imports System.Xml

Namespace Platforms.Common.DeviceTemplates
    ''' <summary>
    ''' Represents the ExtendedIO component.
    ''' </summary>
    Public Class ExtendedIOComponent
        Inherits DeviceTemplateComponent

#Region " Attributes "

        Private m_NumberOfInputs As Integer
        Private m_NumberOfOutputs As Integer
        Private m_MainDeviceName As String
        ''' <summary>
        ''' Filled once by the constructor in the order the Module elements appear, so index 0 holds
        ''' the first Module child.
        ''' </summary>
        Private m_Modules As New List(Of ExtendedIOModule)


#End Region

#Region " Properties "

        Public ReadOnly Property NumberOfInputs() As Integer
            Get
                Return Me.m_NumberOfInputs
            End Get
        End Property

        Public ReadOnly Property NumberOfOutputs() As Integer
            Get
                Return Me.m_NumberOfOutputs
            End Get
        End Property

        Public ReadOnly Property MainDeviceName() As String
            Get
                Return Me.m_MainDeviceName
            End Get
        End Property


#End Region

#Region " Initialization "

        ''' <summary>
        ''' Creates a new <see cref="ExtendedIOComponent"></see> from the given XML element.
        ''' </summary>
        Public Sub New(node As XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)

            ' Integer.Parse throws if the attribute holds non-numeric text; an absent attribute
            ' falls back to "0".
            Me.m_NumberOfInputs = Integer.Parse(template.TemplateManager.GetAttributeValue("numberOfInputs", node, "0"))
            Me.m_NumberOfOutputs = Integer.Parse(template.TemplateManager.GetAttributeValue("numberOfOutputs", node, "0"))
            Me.m_MainDeviceName = template.TemplateManager.GetAttributeValue("mainDeviceName", node, [String].Empty)

            Dim xmlModules As XmlNodeList = node.SelectNodes("child::Module")

            For Each xmlModule As XmlNode In xmlModules
                Dim newModule = New ExtendedIOModule(xmlModule)

                Me.m_Modules.Add(newModule)
            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing rather than throwing for a negative index or one at or past the module
        ''' count, so with two modules only 0 and 1 yield a module.
        ''' </summary>
        Public Function GetExtendedIOModule(index As Integer) As ExtendedIOModule
            If index < 0 OrElse index >= Me.m_Modules.Count Then
                Return Nothing
            End If

            Return Me.m_Modules(index)
        End Function

#End Region
    End Class

End Namespace
