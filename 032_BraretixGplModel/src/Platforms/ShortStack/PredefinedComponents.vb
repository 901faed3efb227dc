' Declares two component types that add nothing to their bases: a boolean constant built on
' CommonComponent, and a space comfort controller built on LonworksCustomizableComponent.
Imports System.Xml
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Platforms.ShortStack
    Public Class BooleanConstantComponent
        Inherits CommonComponent

        Sub New(ByVal node As XmlNode, ByVal template As DeviceTemplate)
            MyBase.New(node, template)
        End Sub

    End Class


End Namespace


Namespace Platforms.ShortStack

    Public Class SpaceComfortControllerComponent
        Inherits LonworksCustomizableComponent

        Sub New(ByVal node As XmlNode, ByVal template As DeviceTemplate)
            MyBase.New(node, template)
        End Sub

    End Class


End Namespace
