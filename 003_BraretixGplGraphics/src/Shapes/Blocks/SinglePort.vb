' Two one-port flag shapes built on SinglePort. SinglePortOutput wraps an exported input port
' model and shows an output port, while SinglePortInput wraps an exported output port model and
' shows an input port. Each takes its color and outline from CustomizablePropertyManager when set,
' with the port-field color and a forward or backward flag as defaults.
Imports Braretix.Gpl.Graphics.Edit
Imports Braretix.[Shared].Runtime

Namespace Shapes.Blocks
Public Class SinglePortOutput
    Inherits SinglePort

    Public Sub New(port As Model.Shapes.Blocks.ExportedInputPort,
                   gManager As GlobalManager,
                   rounder As Integer)
        MyBase.New(port, gManager, rounder, Enums.ShapeTypes.SingleOutputPort)
        BackColor = CType(If(CustomizablePropertyManager.Exists(Me.GetType(), "Color"), CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Color"), gManager.ColorManager.Color(Enums.Colors.PortFieldBack)), Drawing.Color)
        ' Port drawing follows the manager's PaintPort setting, which also switches GetShapeForm
        ' to a plain rectangle.
        OutputPorts(0).EnablePaintPort = gManager.PaintPort
    End Sub

    Protected Overrides Function GetShapeForm() As ShapeForm
        ' The "Form" override is looked up under SinglePortOutput itself, with ForwardFlag used
        ' when none exists.
        Return If(GlobalManager.PaintPort, ShapeForm.Rectangle, CType(If(CustomizablePropertyManager.Exists(GetType(SinglePortOutput), "Form"), CustomizablePropertyManager.GetPropertyValue(GetType(SinglePortOutput), "Form"), ShapeForm.ForwardFlag), ShapeForm))
    End Function
End Class

Public Class SinglePortInput
    Inherits SinglePort

    Public Sub New(port As Model.Shapes.Blocks.ExportedOutputPort,
                   gManager As GlobalManager,
                   rounder As Integer)
        MyBase.New(port, gManager, rounder, Enums.ShapeTypes.SingleInputPort)
        BackColor = CType(If(CustomizablePropertyManager.Exists(Me.GetType(), "Color"), CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Color"), gManager.ColorManager.Color(Enums.Colors.PortFieldBack)), Drawing.Color)
        InputPorts(0).EnablePaintPort = gManager.PaintPort
    End Sub

    Protected Overrides Function GetShapeForm() As ShapeForm
        ' When PaintPort is off, a customized "Form" for SinglePortInput is used, or BackwardFlag
        ' by default.
        Return If(GlobalManager.PaintPort, ShapeForm.Rectangle, CType(If(CustomizablePropertyManager.Exists(GetType(SinglePortInput), "Form"), CustomizablePropertyManager.GetPropertyValue(GetType(SinglePortInput), "Form"), ShapeForm.BackwardFlag), ShapeForm))
    End Function
End Class

End Namespace
