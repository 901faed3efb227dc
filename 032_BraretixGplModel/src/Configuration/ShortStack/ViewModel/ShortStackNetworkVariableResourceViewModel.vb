Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.ShortStack.ViewModel

  ''' <summary>
  ''' Common ViewModel of the network variable input and output resources.
  ''' </summary>
  Public MustInherit Class ShortStackNetworkVariableResourceViewModel
    Inherits ShortStackResourceViewModel

#Region "Constructor"

    Public Sub New(value As ShortStackNetworkVariableResource)
      MyBase.New(value)
    End Sub

#End Region

  End Class
End Namespace
