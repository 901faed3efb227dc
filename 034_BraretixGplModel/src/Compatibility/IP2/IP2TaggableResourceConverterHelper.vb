' Strips IP LogicalTreeTag entries from the tag lists of a project's taggable resources. The
' public overload walks the resource manager, and the private overload edits one resource's tags.
Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility.IP2

    Public Class IP2TaggableResourceConverterHelper

        Private Shared Sub ClearLogicalTreeTags(res As ITaggablePropertyContainer)
            ' The matching tags are first copied into a separate list, because removing them while
            ' enumerating the live tag collection would break the enumeration.
            Dim logicalTreeTags As List(Of Configuration.IP.LogicalTreeTag) = res.TagsProperty.Value.OfType(Of Configuration.IP.LogicalTreeTag).ToList()
            For Each ltt In logicalTreeTags
                res.TagsProperty.Value.Remove(ltt)
            Next
        End Sub

        Public Shared Sub ClearLogicalTreeTags(project As Project)
            Dim resMgr As ResourceManager = project.ResourceManager
            ' A project without a resource manager is left unchanged.
            If resMgr Is Nothing Then
                Return
            End If

            For Each res In resMgr.GetResources(Of ITaggablePropertyContainer)(True)
                ClearLogicalTreeTags(res)
            Next
        End Sub

    End Class

End Namespace
