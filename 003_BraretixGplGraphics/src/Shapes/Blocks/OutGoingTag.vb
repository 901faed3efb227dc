' Tag block with a single input port whose color and outline can be overridden through
' CustomizablePropertyManager, falling back to built-in defaults.
Imports Braretix.Gpl.Graphics.Shapes.Ports
Imports Braretix.Gpl.Graphics.Utils
Imports Braretix.[Shared].Runtime

Namespace Shapes.Blocks
Public Class OutGoingTag
    Inherits SingleInput

    Public Sub New(block As Model.Shapes.Blocks.OutgoingTag,
                   manager As Edit.GlobalManager,
                   rounder As Integer)
        MyBase.New(block, manager, rounder, Edit.Enums.ShapeTypes.OutGoingTag)
        ' A customized "Color" looked up by the runtime type replaces the fixed default color when
        ' it exists.
        BackColor = CType(If(CustomizablePropertyManager.Exists(Me.GetType(), "Color"), CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Color"), Drawing.Color.FromArgb(0, 149, 171)), Drawing.Color)
        InputPorts(0).EnablePaintPort = manager.PaintPort
    End Sub

    Protected Overrides Function GetShapeForm() As ShapeForm
        ' A rectangle is used while port painting is on; otherwise the outline is a customized
        ' "Form" keyed by OutGoingTag, or BackwardTag when none is set.
        Return If(GlobalManager.PaintPort, ShapeForm.Rectangle, CType(If(CustomizablePropertyManager.Exists(GetType(OutGoingTag), "Form"), CustomizablePropertyManager.GetPropertyValue(GetType(OutGoingTag), "Form"), ShapeForm.BackwardTag), ShapeForm))
    End Function

End Class
End Namespace
