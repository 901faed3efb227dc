Imports System.Text.RegularExpressions

Namespace Tools
    ''' <summary>
    ''' Writes and scans parameter strings such as Source="a";Target=b with the separators and
    ''' quotation delimiter of a <see cref="ParameterStringFormatingOptions"/>.
    ''' </summary>
    Public NotInheritable Class ParameterStringTools

        Private Sub New()
        End Sub

        Public Shared Function FormatParameterString(ByVal parameters As ParameterInfoCollection, ByVal options As ParameterStringFormatingOptions) As String
            Dim parts As New List(Of String)
            For Each param As IParameterInfo In parameters
                Dim valueText As String = If(param.Quoted, options.QuotationDelimiter & param.Value & options.QuotationDelimiter, param.Value)
                If TypeOf param Is INamedParameterInfo Then
                    parts.Add(DirectCast(param, INamedParameterInfo).Name & options.NameValueSeparator & valueText)
                Else
                    parts.Add(valueText)
                End If
            Next
            Return String.Join(CStr(options.ParameterSeparator), parts)
        End Function

        ''' <summary>
        ''' Parameters with a name come back as <see cref="NamedParameterInfo"/>, the others as
        ''' <see cref="ParameterInfo"/>. Unquoted values lose their trailing blanks.
        ''' </summary>
        Public Shared Function ScanParameterString(ByVal text As String, ByVal options As ParameterStringFormatingOptions) As ParameterInfoCollection
            Dim result As New ParameterInfoCollection
            For Each m As Match In Regex.Matches(text, options.ScanningPattern)
                If m.Length = 0 Then Continue For
                Dim quoted As Boolean = m.Groups("QuotedValue").Success
                Dim value As String = If(quoted, m.Groups("QuotedValue").Value, m.Groups("UnquotedValue").Value.TrimEnd())
                If m.Groups("Name").Success Then
                    result.Add(New NamedParameterInfo(m.Groups("Name").Value, value, quoted))
                Else
                    result.Add(New ParameterInfo(value, quoted))
                End If
            Next
            Return result
        End Function

    End Class
End Namespace
