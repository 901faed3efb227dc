' Builds a toolbox for nLight blocks, with two named groups. The "nLight" group gets four entries
' and the "Generics" group gets one. Each entry pairs a display name with the block type it stands
' for.
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Gpl.Model.Toolboxes

Namespace Model.Platforms.IP.NLight
    Public Class NLightToolbox
        Inherits Toolbox

        Public Sub New()
            Dim nLightGroup = New ToolboxGroup() With {
                    .Name = "nLight"
            }
            Dim genericGroup = New ToolboxGroup() With {
                .Name = "Generics"
            }

            ' The groups are added in this order, so "nLight" comes before "Generics" in the
            ' inherited Groups list.
            Groups.Add(nLightGroup)
            Groups.Add(genericGroup)


            'nLight section 
            nLightGroup.Elements.Add(New ToolboxElement() With {
                .Name = "nLight Device",
                .Type = GetType(NLightDevice)
            })

            nLightGroup.Elements.Add(New ToolboxElement() With {
                .Name = "nLight Profile",
                .Type = GetType(NLightProfile)
            })


            nLightGroup.Elements.Add(New ToolboxElement() With {
                .Name = "nLight Channel",
                .Type = GetType(NLightChannel)
            })


            ' The calculator type is registered like the shape blocks above, with just a name and
            ' a type.
            nLightGroup.Elements.Add(New ToolboxElement() With {
                .Name = "nLight Channel Calculator",
                .Type = GetType(nLightChannelResourceNumberCalculator)
            })

            ' generic section 
            genericGroup.Elements.Add(New ToolboxElement() With {
               .Name = "Generic nLight Channel",
               .Type = GetType(GenericNLightChannel)
           })


        End Sub

    End Class
End Namespace
