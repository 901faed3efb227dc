' Builds an EventComponent from the node and template, adding no state of its own.
Namespace Platforms.Common.DeviceTemplates
Public Class ScheduleComponent
    Inherits EventComponent

    Public Sub New(node As System.Xml.XmlNode, template As DeviceTemplate)
        MyBase.New(node, template)
    End Sub
End Class
End Namespace
