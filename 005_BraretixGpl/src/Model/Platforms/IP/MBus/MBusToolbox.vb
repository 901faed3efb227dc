' Builds a toolbox with one "Inputs & Outputs" group that holds a single "M-Bus Device" element,
' whose Type is MBusDevice.
Imports System.Windows.Forms
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.MBus

Namespace Model.Platforms.IP.MBus
    Public Class MBusToolbox 
        Inherits Toolbox

        Public Sub New()
            Dim ioGroup As New ToolboxGroup With {
               .Name = "Inputs & Outputs"
            }

            Groups.Add(ioGroup)

            ioGroup.Elements.Add(
                   New ToolboxElement With {
                   .Name = "M-Bus Device",
                   .Type = GetType(MBusDevice)
               })

        End Sub
    End Class
End Namespace
