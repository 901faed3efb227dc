' Object tree displayer for ShortStack that hides the context menu on property editors whose bound
' member belongs to a Network.Data.Lon.Drf.TreeNodeBase; other editors follow the base rules.
Imports System.ComponentModel
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Network.Win
Imports System.Drawing
Imports System.Windows.Forms
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack
    Public Class ShortStackObjectTreeDisplayer
        Inherits CommonObjectTreeDisplayer

#Region "Methods"

        Protected Overrides Function CanShowContextMenuOnEditor(editor As PropertyEditor) As Boolean
            ' BoundProperty must be an ObjectMember, otherwise the CType throws.
            If TypeOf CType(editor.BoundProperty, ObjectMember).Owner Is Network.Data.Lon.Drf.TreeNodeBase Then
                Return False
            End If

            Return MyBase.CanShowContextMenuOnEditor(editor)
        End Function
#End Region
    End Class
End Namespace
