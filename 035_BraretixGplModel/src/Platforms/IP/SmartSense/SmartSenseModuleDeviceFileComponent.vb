' A device file component that additionally reads internalOnly and internalModelType from its
' template XML node.
Namespace Platforms.IP.SmartSense
    Public Class SmartSenseModuleDeviceFileComponent
        Inherits Model.Platforms.Common.DeviceTemplates.DeviceFileComponent
        Implements ISmartSenseModuleComponent

#Region " Properties "

        Public ReadOnly Property InternalOnly As Boolean Implements ISmartSenseModuleComponent.InternalOnly
        Public ReadOnly Property InternalModelType As Integer Implements ISmartSenseModuleComponent.InternalModelType
        Public ReadOnly Property HasInternalModule As Boolean Implements ISmartSenseModuleComponent.HasInternalModule
            Get
                ' The default of -1 means there is no internal module, while 0 or above counts as
                ' having one.
                Return Me.InternalModelType >= 0
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(node As Xml.XmlNode, template As Common.DeviceTemplates.DeviceTemplate)
            MyBase.New(node, template)

            ' A missing internalOnly attribute defaults to "false".
            Me._InternalOnly = template.TemplateManager.GetAttributeValue("internalOnly", node, "false") = "true"
            Me._InternalModelType = template.TemplateManager.GetAttributeValue("internalModelType", node, -1)
        End Sub
#End Region

    End Class
End Namespace
