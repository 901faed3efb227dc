Namespace Runtime

  Partial Public NotInheritable Class CustomizablePropertyManager

    ''' <summary>
    ''' Calls a customized function registered (as a delegate) for a type or one of its base types.
    ''' </summary>
    ''' <param name="type">The type from which the search starts.</param>
    ''' <param name="name">The name under which the function is registered.</param>
    ''' <param name="result">Receives the function's result; left unchanged when none is registered.</param>
    ''' <param name="params">The arguments passed to the function.</param>
    ''' <returns>True if a function was found and called, False otherwise.</returns>
    Public Shared Function TryInvokeFunction(Of T)(ByVal type As Type, ByVal name As String, ByRef result As T, ByVal ParamArray params As Object()) As Boolean
      ' As in InvokeMethod, the walk goes from type up through its base types and the first
      ' customized type wins.
      If Exists(type, name) Then
        result = CType(DirectCast(GetPropertyValue(type, name), [Delegate]).DynamicInvoke(params), T)
        Return True
      ElseIf type.BaseType IsNot Nothing Then
        Return TryInvokeFunction(type.BaseType, name, result, params)
      End If

      Return False
    End Function

  End Class

End Namespace
