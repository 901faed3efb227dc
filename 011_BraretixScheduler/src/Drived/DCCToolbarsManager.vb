' Subclasses the toolbars manager, passing the container straight to the base constructor.
Imports Infragistics.Win.UltraWinToolbars

Namespace Drived
Public Class DCCToolbarsManager
    Inherits Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New(container)
    End Sub
End Class
End Namespace
