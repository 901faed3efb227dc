' Defines the toolbox that offers ByteLight Group blocks, in one group named ByteLight.
Imports Braretix.Gpl.Model.Toolboxes
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.ByteLight
Namespace Model.Platforms.IP.ByteLight
Public Class ByteLightToolbox
	Inherits Toolbox
	Public Sub New()
		Dim group As New ToolboxGroup() With {.Name = "ByteLight"}
		MyBase.Groups.Add(group)
		group.Elements.Add(New ToolboxElement() With {.Name = "ByteLight Group", .Type = GetType(ByteLightGroup)})
    End Sub
End Class
End Namespace
