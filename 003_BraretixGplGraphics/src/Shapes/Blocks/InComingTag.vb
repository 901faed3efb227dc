' Tag block with a single output port whose color and outline can be overridden through
' CustomizablePropertyManager, falling back to built-in defaults.
Imports Braretix.[Shared].Runtime

Namespace Shapes.Blocks
Public Class IncomingTag
    Inherits SingleOutput

    Public Sub New(block As Model.Shapes.Blocks.IncomingTag,
                   manager As Edit.GlobalManager,
                   rounder As Integer)
        MyBase.New(block, manager, rounder, Graphics.Edit.Enums.ShapeTypes.IncomingTag)
        ' A customized "Color" keyed by the runtime type takes precedence over the fixed default
        ' color.
        BackColor = CType(If(CustomizablePropertyManager.Exists(Me.GetType(), "Color"), CustomizablePropertyManager.GetPropertyValue(Me.GetType(), "Color"), Drawing.Color.FromArgb(55, 230, 5)), Drawing.Color)
        OutputPorts(0).EnablePaintPort = manager.PaintPort
    End Sub

    Protected Overrides Function GetShapeForm() As ShapeForm
        ' With port painting on, the tag is drawn as a plain rectangle; otherwise it uses a
        ' customized "Form" keyed by IncomingTag, or ForwardTag by default.
        Return If(GlobalManager.PaintPort, ShapeForm.Rectangle, CType(If(CustomizablePropertyManager.Exists(GetType(IncomingTag), "Form"), CustomizablePropertyManager.GetPropertyValue(GetType(IncomingTag), "Form"), ShapeForm.ForwardTag), ShapeForm))
    End Function
End Class
End Namespace
