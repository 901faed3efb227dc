' Binding action that passes its source and destination identifiers to
' NetworkVariableBindingAction and adds no behaviour of its own.
Namespace Lon

Public Class RemoveNetworkVariableBindingAction
    Inherits NetworkVariableBindingAction

    Public Sub New(ByVal sourceIdentifier As NetworkVariableIdentifier, ByVal destinationIdentifier As NetworkVariableIdentifier)
        MyBase.New(sourceIdentifier, destinationIdentifier)
    End Sub

End Class

End Namespace
