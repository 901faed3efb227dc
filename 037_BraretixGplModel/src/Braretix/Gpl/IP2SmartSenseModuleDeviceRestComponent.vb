Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports System.Xml

Namespace Global.Braretix.Gpl
    ''' <summary>
    ''' Class representing a SmartSense Module.
    ''' </summary>
    Public Class IP2SmartSenseModuleDeviceRestComponent
        Inherits DeviceRestComponent
        Implements ISmartSenseModuleComponent

        ''' <summary>
        ''' Gets whether this module is internal only.
        ''' </summary>
        Public ReadOnly Property InternalOnly As Boolean Implements ISmartSenseModuleComponent.InternalOnly

        ''' <summary>
        ''' Gets the internal module model type.
        ''' </summary>
        Public ReadOnly Property InternalModelType As Integer Implements ISmartSenseModuleComponent.InternalModelType

        ''' <summary>
        ''' Gets whether this module contains an internal module.
        ''' </summary>
        Public ReadOnly Property HasInternalModule As Boolean Implements ISmartSenseModuleComponent.HasInternalModule
            Get
                ' A negative InternalModelType means no internal module; the constructor defaults
                ' it to -1 when the attribute is absent.
                Return InternalModelType >= 0
            End Get
        End Property

        ''' <summary>
        ''' Instantiates a new <see cref="IP2SmartSenseModuleDeviceRestComponent"/> from <paramref name="node"/>.
        ''' </summary>
        ''' <param name="node">The <see cref="IP2SmartSenseModuleDeviceRestComponent"/> <see cref="XmlNode"/>.</param>
        ''' <param name="template">The device template.</param>
        Public Sub New(node As XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)

            ' Only the exact attribute text "true" sets InternalOnly; an absent attribute reads as
            ' "false".
            InternalOnly = template.TemplateManager.GetAttributeValue("internalOnly", node, "false") = "true"
            InternalModelType = template.TemplateManager.GetAttributeValue("internalModelType", node, -1)
        End Sub
    End Class
End Namespace
