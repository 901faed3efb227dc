Imports System.Runtime.CompilerServices

Namespace Lon
    ''' <summary>
    ''' Questions asked of any <see cref="INetworkVariable"/>.
    ''' </summary>
    Public Module NetworkVariableExtensions
        ''' <summary>
        ''' Whether the variable is bound: a <see cref="NetworkVariable"/> answers from its selector;
        ''' a variable of another kind (REST, whose links cannot be read) counts as unbound.
        ''' </summary>
        <Extension()>
        Public Function IsBound(nv As INetworkVariable) As Boolean
            Dim networkVariable = TryCast(nv, NetworkVariable)
            Return networkVariable IsNot Nothing AndAlso networkVariable.IsBound
        End Function
    End Module
End Namespace
