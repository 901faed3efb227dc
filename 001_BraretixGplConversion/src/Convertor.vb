' Settles the output path, then hands the work to one of two converters according to the input
' file's extension. GetOutputFileName runs first, so both converters receive a non-empty output
' path even when the caller passes none.
Imports Braretix.Gpl.Conversion.Ax
Imports Braretix.Gpl.Conversion.Gfx
Imports Braretix.Network.Data
Imports Braretix.Shared.Rules

Public NotInheritable Class Convertor

    Public Shared Sub Convert(ByVal inputName As String, ByVal outputName As String, target As MeasurementSystem, xmlRulesFile As String)
        outputName = GetOutputFileName(inputName, outputName, target)
        ' The extension check ignores case through ToLower, so "SITE.GFX" also goes to
        ' ProjectConvertor; any other extension, or none, falls through to AxConvertor.
        If inputName.ToLower().EndsWith(".gfx") Then
            ProjectConvertor.Convert(inputName, outputName, target, xmlRulesFile)

            Return

        End If

        AxConvertor.Convert(inputName, outputName, target, xmlRulesFile)

    End Sub

    ''' <summary>
    ''' A caller-supplied name is returned exactly as given, with no check of its folder or
    ''' extension.
    ''' </summary>
    Public Shared Function GetOutputFileName(inputName As String, ByVal outputName As String, target As MeasurementSystem) As String
        If String.IsNullOrEmpty(outputName) Then
            ' The target's name goes before the extension, in the input's folder. For example,
            ' C:\p\site.gfx with target T gives C:\p\siteT.gfx.
            outputName = IO.Path.Combine(IO.Path.GetDirectoryName(inputName), String.Format("{0}{1}{2}", IO.Path.GetFileNameWithoutExtension(inputName), target.ToString(), IO.Path.GetExtension(inputName)))

        End If
        Return outputName

    End Function

End Class
