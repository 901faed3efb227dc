Imports Braretix.Gpl.Skin.Actions
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinToolbars

Namespace Global.Braretix.Gpl.Skin
    Partial Public Class SkinApplication

        ''' <summary>
        ''' Registers the skin's actions under the names the other parts invoke through
        ''' CustomizablePropertyManager.InvokeMethod (a form opening calls "Window", a tree "Tree",
        ''' ...), so what opens after the main window takes the skin too.
        ''' </summary>
        Private Sub SetActionDelegates()
            Dim windowAction As New InvokeAction(Me.ActionToChangeWindowAppearances)
            Dim imageListAction As New ImageListManager()
            Dim scheduleAction As New UltraScheduleAppearancesManager(Me.ActionToChangeNormalObjectAppearance)

            RegisterActionDelegate(GetType(Control), "Window", AddressOf windowAction.Execute)
            RegisterActionDelegate(GetType(Control), "Tree", AddressOf Me.ActionToChangeTreeControlAppearances.Execute)
            RegisterActionDelegate(GetType(Control), "BackgroundColor", AddressOf Me.WindowBackgroundColorManager.Execute)
            RegisterActionDelegate(GetType(Control), "Schedule", AddressOf scheduleAction.Execute)
            RegisterActionDelegate(GetType(ImageList), "ImageList", AddressOf imageListAction.Execute)
            RegisterActionDelegate(GetType(UltraDockManager), "DockedWindowColor", AddressOf Me.ActionToChangeDockedWindowAppearances.Execute)
            RegisterActionDelegate(GetType(ContextualTabGroup), "ContextualTabGroup", AddressOf Me.ActionToChangeToolbarsAppearances.ContextualTabExecute)
            RegisterActionDelegate(GetType(ContextualTabGroup), "RemoveContextualTabGroup", AddressOf Me.ActionToChangeToolbarsAppearances.RemoveContextualTabExecute)
        End Sub

        ''' <summary>
        ''' InvokeMethod calls the delegate with the target object and the parameter array.
        ''' </summary>
        Private Shared Sub RegisterActionDelegate(type As Type, name As String, method As System.Action(Of Object, Object()))
            CustomizablePropertyManager.AddPropertyValue(type, name, method)
        End Sub

    End Class
End Namespace
