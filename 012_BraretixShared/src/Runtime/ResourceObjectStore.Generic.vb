Imports System.Resources

Namespace Runtime
  Partial Class ResourceObjectStore

    ''' <summary>
    ''' GetResourceObject typed as its caller expects it (Nothing when absent).
    ''' </summary>
    Public Shared Function GetResourceObject(Of T)(ByVal name As String, ByVal storeName As String, ByVal defaultManager As ResourceManager) As T
      Return CType(GetResourceObject(name, storeName, defaultManager), T)
    End Function

  End Class
End Namespace
