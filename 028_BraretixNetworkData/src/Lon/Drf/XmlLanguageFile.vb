' Serves the language strings of one XML DRF catalog entry. The constructor keeps the XML node and
' reads its "lang" attribute. String lookups then run XPath queries against that node, and the
' locale is resolved through DrfLanguageManager using the stored key.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Lon.Drf
    ''' <summary>
    ''' Wrapper for a XML DRF Language file in a Xml DRF catalog.
    ''' </summary>
    ''' <remarks></remarks>
    Class XmlLanguageFile
        Inherits LanguageFile

#Region "Private members"
        Private m_Content As XmlNode
        Private m_LanguageKey As String

#End Region

#Region "Properties"

        ''' <summary>
        ''' Resolves the key on every read. A key unknown to DrfLanguageManager, including the empty
        ''' default when "lang" is absent, yields 0.
        ''' </summary>
        Public Overrides ReadOnly Property Local As Integer
            Get
                Dim langInfo As DrfLanguageInfo = DrfLanguageManager.GetLanguageFromKey(m_LanguageKey)
                If langInfo IsNot Nothing Then
                    Return langInfo.DrfLocal
                End If
                Return 0
            End Get
        End Property


#End Region

#Region "Construction"

        ''' <summary>
        ''' Creates a new instance of <see cref="XmlLanguageFile"/>.
        ''' </summary>
        ''' <param name="filePath"></param>
        ''' <param name="fileScope"></param>
        ''' <param name="programId"></param>
        ''' <param name="owner"></param>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Friend Sub New(filePath As String, fileScope As FileScope, programId As ProgramIdInfo, owner As XmlCatalog, node As XmlNode)
            ' The base receives an empty path rather than filePath, because all content comes from
            ' the node kept in m_Content.
            MyBase.New(String.Empty, fileScope, programId, owner)
            m_Content = node
            m_LanguageKey = XmlTools.GetAttributeValue("lang", node, String.Empty)
        End Sub

#End Region

#Region "Load"

        Public Overrides Function GetString(index As Integer) As String
            Dim result As String = String.Empty
            ' Takes the text child of the String element whose id attribute equals index; for
            ' example, index 7 queries String[@id='7']/text(). A missing element or an element
            ' with no text leaves the empty default.
            Dim textNode As XmlNode = m_Content.SelectSingleNode(String.Format("String[@id='{0}']/text()", index))
            If textNode IsNot Nothing Then
                result = textNode.Value
            End If
            Return result
        End Function

#End Region

#Region "Methods"

        Protected Overrides Function GetNumberOfString() As Integer
            ' Counts only direct String children of the language node.
            Return m_Content.SelectNodes("String").Count
        End Function

#End Region

    End Class
End Namespace
