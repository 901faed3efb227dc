Namespace ObjectTree
Partial Class PropertyContainerDynamicUI
    Inherits System.Windows.Forms.UserControl

    'PropertyContainerDynamicUI overrides dispose to dispose the customization handlers.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        UICustomizationHandlers.ForEach(Sub(handler) handler.Dispose())
        UICustomizationHandlers.Clear()
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
