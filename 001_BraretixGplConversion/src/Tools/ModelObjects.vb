' Resolves a type by its full name inside a named assembly loaded into the current AppDomain. It
' returns Nothing when either the assembly or the type cannot be found.
Imports System.Reflection

Namespace Tools
Public NotInheritable Class ModelObjects

    Public Shared Function GetTypeByFullNameWithAssemblyName(ByVal typefullname As String, assemblyName As String) As Type
        Try
            ' Passing False makes a missing type come back as Nothing rather than throw. A failing
            ' assembly load is caught and logged, and the function then returns Nothing.
            Dim t As Type = AppDomain.CurrentDomain.Load(assemblyName).GetType(typefullname, False)
            If t IsNot Nothing Then
                Return t
            End If

        Catch ex As Exception
            Loggers.Logger.Error(String.Format("An error occured while loading the type '{0}' in an assembly '{1}'.", typefullname, assemblyName), ex)
        End Try

        Return Nothing
    End Function

End Class
End Namespace
