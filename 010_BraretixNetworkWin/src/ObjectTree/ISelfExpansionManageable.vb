Imports System.ComponentModel


Namespace ObjectTree

  ''' <summary>
  ''' Interface which defines members that allow
  ''' to control expansion of the object tree node.
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface ISelfExpansionManageable

    ''' <summary>
    ''' Occurs when the object node is expanding.
    ''' </summary>
    ''' <param name="sender">Origin of the event.</param>
    ''' <param name="e">Provides data for the <see cref="SelfControllingObjectNode.Expanding"/> event.</param>
    ''' <remarks>
    ''' This method occurs before <see cref="OnExpanded"/>.
    ''' </remarks>
    Sub OnExpanding(sender As Object, e As CancelEventArgs)

    ''' <summary>
    ''' Occurs when the object node is expanded.
    ''' </summary>
    ''' <param name="sender">Origin of the event.</param>
    ''' <param name="e">Provides data for the <see cref="SelfControllingObjectNode.Expanded"/> event.</param>
    ''' <remarks></remarks>
    Sub OnExpanded(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Occurs when the object node is collapsing.
    ''' </summary>
    ''' <param name="sender">Origin of the event.</param>
    ''' <param name="e">Provides data for the <see cref="SelfControllingObjectNode.Collapsing"/>.</param>
    ''' <remarks>This method occurs before <see cref="OnCollapsed"/></remarks>
    Sub OnCollapsing(sender As Object, e As CancelEventArgs)

    ''' <summary>
    ''' Occurs when the object node is collapsed.
    ''' </summary>
    ''' <param name="sender">Origin of the event.</param>
    ''' <param name="e">Provides data for the <see cref="SelfControllingObjectNode.Collapsed"/> event.</param>
    ''' <remarks></remarks>
    Sub OnCollapsed(sender As Object, e As EventArgs)

  End Interface
End Namespace
