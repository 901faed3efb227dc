' Stores named compilation parameters as a string-keyed dictionary of arbitrary values and reads
' one back with a fallback.
Imports System

#Region "CompilationParameters"

Namespace Compilation
    Public Class CompilationParameters
        Inherits System.Collections.Generic.Dictionary(Of String, Object)

#Region "Properties"

#End Region

#Region "Methods"

        Public Function GetParameterValue(parameterKey As String,
                                          defaultValue As Object) As Object

            Dim value As Object = Nothing

            ' A key stored with the value Nothing still returns Nothing; the default applies only
            ' when the key is missing.
            If Me.TryGetValue(parameterKey, value) Then
                Return value
            End If

            Return defaultValue

        End Function

#End Region

    End Class
End Namespace

#End Region
