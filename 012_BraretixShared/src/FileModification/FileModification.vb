' Describes one edit to a FileInfo and applies it in ProcessFile, with Mode choosing among three
' paths. XPath mode rewrites the text of the first node the query selects using a regex
' replacement. Fixed mode overwrites that text with ReplaceRegexPattern verbatim.
' RegularExpression mode hands both patterns to FileInfo.RegexReplace to edit the raw file text.
' The properties carry designer attributes, and Clone copies them one by one.
Imports System.Xml
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace FileModification
    Public Class FileModification
        Implements ICloneable

        Private m_Mode As QueryMode
        Private m_XPathQuery As String
        Private m_SearchRegexPattern As String
        Private m_ReplaceRegexPattern As String

        ''' <summary>
        ''' The DefaultValue attributes match the values the constructors assign, so a designer
        ''' treats those values as unchanged.
        ''' </summary>
        <DefaultValue(GetType(QueryMode), "XPath"), Category("Braretix"), Description("The type of query to use.")> _
        Public Property Mode() As QueryMode
            Get
                Return m_Mode
            End Get
            Set(ByVal value As QueryMode)
                m_Mode = value
            End Set
        End Property

        <Description("The XPath query that specifies what element or attribute value to modify."), Category("Braretix"), DefaultValue("")> _
        Public Property XPathQuery() As String
            Get
                Return m_XPathQuery
            End Get
            Set(ByVal value As String)
                ' Nothing is stored as an empty string, so values set through the properties read
                ' back non-null.
                If value Is Nothing Then
                    value = String.Empty
                End If

                m_XPathQuery = value
            End Set
        End Property


        <DefaultValue("(?<AllText>.*)"), Description("The regex pattern that identify the groups to capture, which is used by the replace pattern. In fixed mode, this pattern will be ignored and the value in ReplaceRegexPattern will be used as a fixed value combined with the XPath query."), Category("Braretix")> _
        Public Property SearchRegexPattern() As String
            Get
                Return m_SearchRegexPattern
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    value = String.Empty
                End If

                m_SearchRegexPattern = value
            End Set
        End Property

        <DefaultValue("${AllText}"), Category("Braretix"), Description("The replacement pattern, which may include any groups that have found by the search pattern. In fixed mode, this pattern will be used as a fixed value combined with the XPath query.")> _
        Public Property ReplaceRegexPattern() As String
            Get
                Return m_ReplaceRegexPattern
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    value = String.Empty
                End If

                m_ReplaceRegexPattern = value
            End Set
        End Property

        Public Sub New()
            m_Mode = QueryMode.XPath
            m_XPathQuery = String.Empty
            m_SearchRegexPattern = "(?<AllText>.*)"
            m_ReplaceRegexPattern = "${AllText}"
        End Sub

        ''' <summary>
        ''' Arguments go straight into the fields, so the setters' Nothing-to-empty conversion does
        ''' not apply here, and Mode stays XPath.
        ''' </summary>
        Public Sub New(ByVal xPathQuery As String, ByVal searchRegexPattern As String, ByVal replaceRegexPattern As String)
            m_Mode = QueryMode.XPath
            m_XPathQuery = String.Empty
            m_SearchRegexPattern = "(?<AllText>.*)"
            m_ReplaceRegexPattern = "${AllText}"

            m_XPathQuery = xPathQuery
            m_SearchRegexPattern = searchRegexPattern
            m_ReplaceRegexPattern = replaceRegexPattern
        End Sub

        Public Sub ProcessFile(ByVal file As FileInfo)
            ' Both node-based modes read file.XmlDocument, which is Nothing until LoadXmlDocument
            ' has run on that FileInfo.
            If Me.Mode = QueryMode.XPath Or Me.Mode = QueryMode.Fixed Then
                Dim node As XmlNode = file.XmlDocument.SelectSingleNode(m_XPathQuery)

                ' A query that matches nothing leaves the file unchanged.
                If node Is Nothing Then
                    Exit Sub
                End If

                ' An element or other non-text node is replaced by its first text child, so a
                ' query may name either the element or its text; an element with no text child is
                ' left alone.
                If TypeOf node Is XmlText = False AndAlso TypeOf node Is XmlAttribute = False Then
                    node = node.SelectSingleNode("text()")
                End If

                If node IsNot Nothing Then
                    If Me.Mode = QueryMode.XPath Then
                        Dim value As String = node.Value
                        ' The replacement ignores case. With the default patterns "(?<AllText>.*)"
                        ' and "${AllText}" the value comes back unchanged, while search "old" and
                        ' replace "new" turn "Old value" into "new value".
                        value = Regex.Replace(value, m_SearchRegexPattern, m_ReplaceRegexPattern, RegexOptions.IgnoreCase)
                        node.Value = value
                    Else
                        node.Value = Me.ReplaceRegexPattern
                    End If
                End If
            ElseIf Me.Mode = QueryMode.RegularExpression Then
                ' This edits only raw text, so it takes effect only if LoadXmlDocument has not
                ' been called on the file.
                file.RegexReplace(Me.SearchRegexPattern, Me.ReplaceRegexPattern)
            End If
        End Sub

        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone()
        End Function

        ''' <summary>
        ''' Copying through the setters gives the copy its own fields, so later changes to either
        ''' instance do not affect the other.
        ''' </summary>
        Public Function Clone() As FileModification
            Dim clonedFileModification As New FileModification()
            clonedFileModification.Mode = Me.Mode
            clonedFileModification.ReplaceRegexPattern = Me.ReplaceRegexPattern
            clonedFileModification.SearchRegexPattern = Me.SearchRegexPattern
            clonedFileModification.XPathQuery = Me.XPathQuery
            Return clonedFileModification
        End Function
    End Class
End Namespace
