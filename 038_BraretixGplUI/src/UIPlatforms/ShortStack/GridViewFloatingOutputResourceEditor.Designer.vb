Namespace UIPlatforms.ShortStack
Partial Class GridViewFloatingOutputResourceEditor
    Inherits GridViewLimitedResourceEditor
End Class
End Namespace
