Imports System.Xml
Imports Braretix.Shared.Rules
Imports Braretix.Shared.Xml

Namespace Ax.Rules

    ''' <summary>
    ''' Base for the rules that convert the station nodes selected by the "xpath" attribute. Each
    ''' node's units are read from its child p element named by "facetsName" ("facets" by default).
    ''' </summary>
    Public MustInherit Class AxXmlNodeRule
        Inherits Rule

        Public ReadOnly Property XPath As String

        Public ReadOnly Property FacetsName As String

        Protected Sub New(ByVal manager As RuleManager, ByVal xmlNode As XmlNode)
            MyBase.New(manager, xmlNode)
            Me.XPath = XmlTools.GetAttributeValue("xpath", xmlNode)
            Me.FacetsName = XmlTools.GetAttributeValue("facetsName", xmlNode, "facets")
        End Sub

        Protected Overrides Function InternalRun(ByVal context As RuleContext, ByVal parentOutput As RuleOutput) As RuleOutput
            Dim axContext As AxConversionContext = TryCast(context, AxConversionContext)
            If axContext Is Nothing Then Return parentOutput

            Dim count As Integer = 0
            For Each item As XmlNode In axContext.Document.SelectNodes(Me.XPath)
                Try
                    If Tools.AxXmlNodes.Convert(axContext, item, Me) Then count += 1
                Catch ex As Exception
                    ' One node that fails is logged and the others are still converted.
                    Tools.Loggers.Logger.Error(String.Format("An error occured while converting the station node '{0}' by the rule {1}.", XmlTools.GetAttributeValue("n", item), Me.GetType.Name), ex)
                End Try
            Next
            Tools.Loggers.Logger.Info(String.Format("{0} station node(s) converted by the rule {1} ({2}).", count, Me.GetType.Name, Me.XPath))
            Return parentOutput
        End Function

    End Class

    ''' <summary>
    ''' Rewrites the unit of the facets (name, symbol, scale) and their min and max.
    ''' </summary>
    Public Class AxXmlFormatNodeRule
        Inherits AxXmlNodeRule

        Public Sub New(ByVal manager As RuleManager, ByVal xmlNode As XmlNode)
            MyBase.New(manager, xmlNode)
        End Sub

    End Class

    ''' <summary>
    ''' Converts the numeric values (attributes selected by "valueXPath" under the facets) to the
    ''' new unit, except the values listed in "reservedValues" (separated by '|').
    ''' </summary>
    Public Class AxXmlValueNodeRule
        Inherits AxXmlNodeRule

        Private ReadOnly m_ReservedValues As New List(Of String)

        Public ReadOnly Property ValueXPath As String

        Public Sub New(ByVal manager As RuleManager, ByVal xmlNode As XmlNode)
            MyBase.New(manager, xmlNode)
            Me.ValueXPath = XmlTools.GetAttributeValue("valueXPath", xmlNode)
            m_ReservedValues.AddRange(XmlTools.GetAttributeValue("reservedValues", xmlNode, String.Empty).Split(New Char() {"|"c}, StringSplitOptions.RemoveEmptyEntries))
        End Sub

        Public Function IsReservedValue(ByVal value As String, ByVal unit As AxTridiumUnit) As Boolean
            Return m_ReservedValues.Contains(value)
        End Function

    End Class

End Namespace
