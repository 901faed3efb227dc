Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace UIPlatforms.ResourceViewers.ShortStack
  ''' <summary>
  ''' Number column that shows a hardware input's or output's own default display name. Any other
  ''' resource shows its type display name plus a number.
  ''' </summary>
  Public Class HardwareIONumberGridColumn
    Inherits ResourceNumberGridColumn

    ''' <summary>
    ''' Initializes a new instance of the <see cref="HardwareIONumberGridColumn"/> class.
    ''' </summary>
    ''' <param name="name">The name.</param>
    ''' <param name="grid">The grid.</param>
    Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid)
      ' The column name doubles as its header text.
      Me.New(name, grid, name)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="HardwareIONumberGridColumn"/> class.
    ''' </summary>
    ''' <param name="name">The name.</param>
    ''' <param name="grid">The grid.</param>
    ''' <param name="text">The text.</param>
    Public Sub New(ByVal name As String, ByVal grid As ResourceViewGrid, ByVal text As String)
      MyBase.New(name, grid, text)
    End Sub

    Public Overrides Function GetValue(ByVal resourceWrapper As ResourceWrapper) As Object
      If TypeOf (resourceWrapper.Resource) Is ShortStackHardwareInputResource Then
        Return CType(resourceWrapper.Resource, ShortStackHardwareInputResource).GetDefaultNameToDisplay
      ElseIf TypeOf (resourceWrapper.Resource) Is ShortStackHardwareOutputResource Then
        Return CType(resourceWrapper.Resource, ShortStackHardwareOutputResource).GetDefaultNameToDisplay
      Else
        ' Index is shown one-based: index 0 displays as "<type name> 1".
        Return Model.Configuration.ResourceManager.GetResourceDisplayName(resourceWrapper.ResourceType) & " " &
               (resourceWrapper.Index + 1)
      End If
    End Function
  End Class
End Namespace
