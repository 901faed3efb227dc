' Applies one operation to every resource reference in a sequence: either its type name is swapped
' for the IP or IP2 equivalent, or the reference is cleared.
Imports Braretix.Gpl.Model.Configuration

Namespace Compatibility.IP2

    Public Class IP2ResourceReferenceConverterHelper

        Public Shared Sub FixResourceReferences(resourceReferences As IEnumerable(Of ResourceReference))
            For Each reference In resourceReferences
                ' GetTypeFullName throws NotSupportedException for an unmapped name, which ends
                ' the loop with the earlier references already rewritten.
                reference.ResourceTypeName.Value = IP2TypesConverterHelper.GetTypeFullName(reference.ResourceTypeName.Value)
            Next
        End Sub

        Public Shared Sub ClearResourceReferences(resourceReferences As IEnumerable(Of ResourceReference))
            For Each reference In resourceReferences
                reference.Clear()
            Next
        End Sub

    End Class

End Namespace
