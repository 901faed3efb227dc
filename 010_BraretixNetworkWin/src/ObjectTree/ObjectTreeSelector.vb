' Tree displayer whose standard toolbar opens with the tree shown and the details pane hidden,
' with the tree toggle taken away from the user.
Imports Braretix.Shared.Collections
Namespace ObjectTree


  ''' <summary>
  ''' Class ObjectTreeSelector.
  ''' Implements the <see cref="ObjectTreeDisplayer" />
  ''' </summary>
  ''' <seealso cref="ObjectTreeDisplayer" />
  Public Class ObjectTreeSelector
    Inherits ObjectTreeDisplayer

#Region "Methods"
    ''' <summary>
    ''' Initializes the standard actions.
    ''' </summary>
    Protected Overrides Sub InitializeStandardActions()
      ' The toggle is disabled and hidden but still set to checked below, so the tree stays
      ' visible and cannot be hidden.
      Me.Toolbars.Tools("ShowHideTree").SharedProps.Enabled = False
      Me.Toolbars.Tools("ShowHideTree").SharedProps.Visible = False
      ' The casts require these toolbar keys to be state buttons, or an InvalidCastException is
      ' thrown.
      DirectCast(Me.Toolbars.Tools("ShowHideTree"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = True
      DirectCast(Me.Toolbars.Tools("ShowHideDetails"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = False

    End Sub

#End Region

#Region "Initialization"
    Public Sub New()

    End Sub
#End Region

  End Class

End Namespace
