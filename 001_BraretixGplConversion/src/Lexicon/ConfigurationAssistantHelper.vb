' Maps the configuration assistant's layout tree node types to their child node type and to the
' key format used to name them. Explorer bar items contain tab containers, which contain editor
' groups.
Imports Braretix.Gpl.Layout.Default.Documents.LayoutTree

Namespace Lexicon
    Public Class ConfigurationAssistantHelper

        ''' <summary>
        ''' Editor groups and any other type have no descendant and return Nothing.
        ''' </summary>
        Public Shared Function GetDescendantType(ByVal type As Type) As Type
            Dim retVal As Type
            If type Is GetType(DefaultLayoutExplorerBarItemsNode) Then
                retVal = GetType(DefaultLayoutTabContainerNode)
            ElseIf type Is GetType(DefaultLayoutTabContainerNode) Then
                retVal = GetType(DefaultLayoutEditorGroupNode)
            Else
                retVal = Nothing
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' Each level adds one placeholder: sheet "S", menu "M" and tab "T" give
        ''' Assistant.Sheet["S"].Menu["M"].Tab["T"].Name. Other types give String.Empty.
        ''' </summary>
        Public Shared Function GetFormat(ByVal type As Type) As String
            Dim retVal As String
            If type Is GetType(DefaultLayoutExplorerBarItemsNode) Then
                retVal = "Assistant.Sheet[""{0}""].Menu[""{1}""].Name"
            ElseIf type Is GetType(DefaultLayoutTabContainerNode) Then
                retVal = "Assistant.Sheet[""{0}""].Menu[""{1}""].Tab[""{2}""].Name"
            ElseIf type Is GetType(DefaultLayoutEditorGroupNode) Then
                retVal = "Assistant.Sheet[""{0}""].Menu[""{1}""].Tab[""{2}""].Group[""{3}""].Name"
            Else
                retVal = String.Empty
            End If
            Return retVal
        End Function

    End Class

End Namespace
