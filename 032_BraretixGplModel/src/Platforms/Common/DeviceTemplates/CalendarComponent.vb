' Calendar component of a device template that adds no behaviour of its own and passes its XML
' node and owning template straight to EventComponent.
Imports System.Xml

Namespace Platforms.Common.DeviceTemplates
    Public Class CalendarComponent
        Inherits EventComponent

        Public Sub New(ByVal node As XmlNode, ByVal template As DeviceTemplate)
            MyBase.New(node, template)

        End Sub

    End Class
End Namespace
