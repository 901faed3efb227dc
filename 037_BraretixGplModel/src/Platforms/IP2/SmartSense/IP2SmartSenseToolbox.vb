' Defines the IP2 SmartSense toolbox: one "Inputs & Outputs" group holding a single "BLE Room
' Device" element whose type is IP2SmartSenseModule.
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.SmartSense

Namespace Platforms.IP2.SmartSense

#Region "TOOLBOX"

    Public Class IP2SmartSenseToolbox
        Inherits Toolboxes.Toolbox

        Public Sub New()
            Dim group = New Toolboxes.ToolboxGroup() With {
               .Name = "Inputs & Outputs"
           }
            Groups.Add(group)
            group.Elements.Add(New Toolboxes.ToolboxElement() With {
               .Name = "BLE Room Device",
               .Type = GetType(IP2SmartSenseModule)
           })
        End Sub
    End Class

#End Region

End Namespace
