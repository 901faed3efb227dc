Imports System.Runtime.CompilerServices
Imports Braretix.Shared.Collections

Namespace ObjectTree

  ''' <summary>
  ''' Key lookup on an object's action list, as DisplayableObjectActionCollection offers it.
  ''' </summary>
  Public Module DisplayableObjectActionListExtensions

    <Extension()>
    Public Function GetActionByKey(ByVal actions As PowerList(Of DisplayableObjectAction), ByVal key As String) As DisplayableObjectAction
      Return actions.FirstOrDefault(Function(obj) String.Equals(obj.Key, key))
    End Function

  End Module
End Namespace
