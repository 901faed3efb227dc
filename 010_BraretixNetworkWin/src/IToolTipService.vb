Imports System.Windows.Forms

''' <summary>
''' Interface for objects that can display tooltip
''' and configure controls.
''' </summary>
Public Interface IToolTipService

  ''' <summary>
  ''' Sets the specified string as the tooltip for the specified control.
  ''' </summary>
  ''' <param name="control">The assciates control.</param>
  ''' <param name="text">The string to display as the tooltip.</param>
  ''' <remarks>To remove the tooltip from the control, set the <paramref name="text"/> to Nothing or String.Empty.</remarks>
  Sub SetTooltip(control As Control, text As String)

  ''' <summary>
  ''' Returns the tooltip which is being displayed for the specified control.
  ''' </summary>
  ''' <param name="control">A <see cref="Windows.Forms.Control"/> for which the tooltip text is desired.</param>
  ''' <param name="text">If the method returns True, the tooltip text is assigned to this parameter.</param>
  ''' <returns>True if the a tooltip is set for the specified control, e.g. <paramref name="text"/> is initialized; false otherwise.</returns>
  ''' <remarks></remarks>
  Function GetTooltip(control As Control, ByRef text As String) As Boolean

End Interface
