' Loads a station XML file, runs the conversion rules over it in place through an
' AxConversionContext, then saves the changed document to the output path; rules come from the
' given file or, when no name is given, from the embedded resource.
Imports System.IO
Imports System.Xml

Namespace Ax

    ''' <summary>
    ''' Converts a Niagara AX station (XML) to another measurement system. An empty rules file uses
    ''' the embedded rules.
    ''' </summary>
    Public NotInheritable Class AxConvertor

        Public Shared Sub Convert(ByVal inputName As String, ByVal outputName As String, ByVal target As Network.Data.MeasurementSystem, ByVal xmlRulesFile As String)
            Dim document As New XmlDocument()
            ' Keeps the station's own whitespace, so the saved file differs only where rules
            ' changed nodes.
            document.PreserveWhitespace = True
            document.Load(inputName)

            Dim context As New AxConversionContext(New Conversion.Rules.ConversionManager(), document, target, GetRuleData(xmlRulesFile))
            ' Rules edit this same document object, so the save must come after Run.
            context.RuleManager.Run(context)
            document.Save(outputName)
            Tools.Loggers.Logger.Info("The station '{0}' is converted to the target measurement system '{1}' in '{2}'.", inputName, target, outputName)
        End Sub

        Private Shared Function GetRuleData(ByVal filename As String) As String
            ' Null and empty names both select the embedded rules.
            If String.IsNullOrEmpty(filename) Then
                Return My.Resources.ConversionRules
            End If
            Return File.ReadAllText(filename)
        End Function

    End Class

End Namespace
