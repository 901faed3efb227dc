' Supplies custom buttons and decides, for each button, whether it is shown.
Namespace UIPlatforms.ResourceViewers
Public Interface ICustomButtonProvider
    ReadOnly Property CustomButtons As List(Of CustomButtonInfo)
    Function IsCustomButtonVisible(ByVal button As CustomButtonInfo) As Boolean
End Interface
End Namespace
