' Adds no members: construction passes node and template to LonworksCustomizableComponent, which
' reads the lmo attribute.
Imports Braretix.Gpl.Model.Platforms.ShortStack.LonMarkProfile

Namespace Platforms.ShortStack
    Public Class NetworkVariableInputComponent
        Inherits LonworksCustomizableComponent

        Public Sub New(node As Xml.XmlNode, template As Platforms.Common.DeviceTemplates.DeviceTemplate)
            MyBase.New(node, template)
        End Sub


    End Class
End Namespace
