' Builds a toolbox with a single "Inputs & Outputs" group whose one element creates
' SmartSenseModule shapes under the name "BLE Room Device".
Namespace Platforms.IP.SmartSense
    Public Class SmartSenseToolbox
        Inherits Model.Toolboxes.Toolbox

#Region " Constructors "

        Public Sub New()
            MyBase.New()
            Dim group = New Model.Toolboxes.ToolboxGroup
            group.Name = "Inputs & Outputs"
            Me.Groups.Add(group)

            group.Elements.Add(New Model.Toolboxes.ToolboxElement With {
                               .Name = "BLE Room Device", .Type = GetType(Shapes.Blocks.IP.SmartSense.SmartSenseModule)})

        End Sub

#End Region

    End Class
End Namespace
