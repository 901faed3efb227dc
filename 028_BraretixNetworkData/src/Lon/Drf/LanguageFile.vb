' Base for DRF files that hold indexed strings. Subclasses supply the string count, the lookup of
' each string and the local identifier, and GetStrings builds a map from 1-based index to text on
' top of them.
Imports Braretix.Shared.Runtime

Namespace Lon.Drf

    Public MustInherit Class LanguageFile
        Inherits DrfFile

        Public MustOverride ReadOnly Property Local As Integer

        Public MustOverride Function GetString(index As Integer) As String
        Protected MustOverride Function GetNumberOfString() As Integer

        Friend Sub New(filePath As String, fileScope As FileScope, programId As ProgramIdInfo, owner As DrfCatalog)
            MyBase.New(filePath, fileScope, programId, owner)
        End Sub

        ''' <summary>
        ''' Get a dictionary of all strings of the file. The key is the index of the string, and the value is the string itself.
        ''' </summary>
        Public Function GetStrings() As Dictionary(Of Integer, String)
            ' Indexes run from 1 to the count. A string that fails to load is logged and skipped,
            ' and empty strings are left out, so the keys can have gaps. A count of 0 yields an
            ' empty dictionary. An error outside a single lookup, such as in the count, is logged
            ' and rethrown.
            Dim result As New Dictionary(Of Integer, String)
            Try
                Dim count = GetNumberOfString()
                For i As Integer = 1 To count
                    Dim stringValue As String = String.Empty
                    Try
                        stringValue = GetString(i)
                    Catch ex As Exception
                        ErrorManager.LogErrorBackgroundOnly(ex, String.Format("Unable to string type information. File: {0}, index:{1}. The error was: ", FilePath, i))
                    End Try
                    If Not String.IsNullOrEmpty(stringValue) Then
                        result.Add(i, stringValue)
                    End If
                Next
            Catch ex As Exception
                ErrorManager.LogErrorBackgroundOnly(ex)
                Throw
            End Try
            Return result
        End Function
    End Class
End Namespace
