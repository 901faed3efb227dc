Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Platforms.Common

    ''' <summary>
    ''' Represents a definition of a event component.
    ''' </summary>
    Public Class EventComponent
        Inherits DeviceTemplateComponent

#Region "Fields"

        ''' <summary>
        ''' The number of event that this component can handle.
        ''' </summary>
        Private m_NumberOfEvents As Integer

#End Region

#Region "Properties"

        ''' <summary>
        ''' The number of event that this component can handle.
        ''' </summary>
        Public ReadOnly Property NumberOfEvents() As Integer
            Get
                Return m_NumberOfEvents
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="EventComponent"/> class based on the specified
        ''' XML node and template.
        ''' </summary>
        ''' <param name="node">The <see cref="XmlNode"/> that represents the component.</param>
        ''' <param name="template">The <see cref="DeviceTemplate"/> that contains this instance.</param>
        Public Sub New(node As Xml.XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)
            ' CInt converts whatever GetAttributeValue returns, so an nbEvents value that is not
            ' numeric throws InvalidCastException here, while the template is being read.
            m_NumberOfEvents = CInt(template.TemplateManager.GetAttributeValue("nbEvents", node, 0))
        End Sub

#End Region

    End Class

End Namespace
