Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Gpl.Model.Shapes.Blocks
Namespace Configuration.Bacnet
''' <summary>
'''  Offers utility methods to read information handled by enumeration resources.
''' </summary>
Public Class BacnetEnumerationResourceHelper

    ''' <summary>
    '''  Reads and returns the <see cref = "PropertyEnumMember"/> list handled by the resource.
    ''' </summary>
    ''' <param name = "resource">The resource.</param>
    ''' <param name = "isBinaryMode">Whether the parent device is in binary mode.</param>
    ''' <returns> The list.</returns>
    Public Shared Function GetEnumerationResourcePropertyEnumMembers(ByVal resource As AdvancedConfigurableResource, ByVal isBinaryMode As Boolean) As List(Of PropertyEnumMember)

        Dim enumMembers = New List(Of PropertyEnumMember)()

        ' Binary mode always yields exactly two members valued 0 and 1. Otherwise the values are
        ' positions, not the members' fixed values.
        Select Case isBinaryMode
            Case False
                Dim enumResource = TryCast(resource, IEnumerationResource)
                If enumResource IsNot Nothing AndAlso enumResource.Enumeration IsNot Nothing Then
                    'Start at index 1
                    Dim index = 1
                    ' Only fixed-value members take an index, so other member kinds leave no gap.
                    ' For example, members Fixed "Off", other, Fixed "On" give 1 "Off" and 2 "On".
                    ' A non-enumeration resource or a missing enumeration gives an empty list.
                    For Each enumMember In enumResource.Enumeration.Members
                        Dim fixEnumMember = TryCast(enumMember, FixedValueEnumerationMember)
                        If fixEnumMember IsNot Nothing Then
                            'Use a unique index for each member, ignoring the fixed value
                            enumMembers.Add(New PropertyEnumMember(CDbl(index), fixEnumMember.TextValue))
                            index += 1
                        End If
                    Next
                End If
            Case Else
                ' In this branch resource must not be Nothing, since its format is read directly.
                ' Non-Boolean formats fall back to fixed texts.
                If TypeOf resource.ResourceFormat Is BooleanFormat Then
                    enumMembers.Add(New PropertyEnumMember(0, CType(resource.ResourceFormat, BooleanFormat).FalseText))
                    enumMembers.Add(New PropertyEnumMember(1, CType(resource.ResourceFormat, BooleanFormat).TrueText))
                Else
                    enumMembers.Add(New PropertyEnumMember(0, "Inactive"))
                    enumMembers.Add(New PropertyEnumMember(1, "Active"))
                End If
        End Select

        Return enumMembers
    End Function

End Class
End Namespace
