' Builds this platform's toolbox entirely inside the constructor, filling the Groups collection
' inherited from Toolbox.
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2.MBus

Namespace Model.Platforms.IP2.MBus
    ''' <summary>
    ''' Adds one "Inputs &amp; Outputs" group whose only element creates an IP2MBusDevice.
    ''' </summary>
    Public Class IP2MBusToolbox
        Inherits Toolbox

        Public Sub New()
            MyBase.New()

            Dim deviceResourceGroup As New ToolboxGroup() With
            {
                .Name = "Inputs & Outputs"
            }

            Me.Groups.Add(deviceResourceGroup)

            ' The element holds the IP2MBusDevice class as a Type rather than an instance, so no
            ' device is created while the toolbox is built.
            deviceResourceGroup.Elements.Add(New ToolboxElement() With
                    {
                        .Name = "M-Bus Device",
                        .Type = GetType(IP2MBusDevice)
                    })

        End Sub

    End Class
End Namespace
