Namespace UIPlatforms.ShortStack
Partial Class GridViewWirelessModuleResourceEditor
    Inherits GridViewLimitedResourceEditor
End Class
End Namespace
