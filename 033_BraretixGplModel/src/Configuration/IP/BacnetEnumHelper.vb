' Turns a port format into an ordered list of state texts. Enum formats give their members' texts,
' and boolean formats give the false text then the true text. Any other format, or an empty
' result, falls back to defaults supplied by the caller. The binary variant forces exactly two
' entries.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.IP
    Public Class BacnetEnumHelper
        Public Const DefaultBinaryInactiveText As String = "Inactive"
        Public Const DefaultBinaryActiveText As String = "Active"

        Public Shared Function GetStatesFromFormat(format As PortFormat, project As Project) As List(Of String)
            Return GetStatesFromFormat(format, project, New List(Of String))
        End Function
        Public Shared Function GetStatesFromFormat(format As PortFormat, project As Project, defaultTexts As IEnumerable(Of String)) As List(Of String)
            Dim ret As List(Of String) = Nothing
            If TypeOf format Is EnumFormat Then
                ret = GetStateTextsFromEnumFormat(DirectCast(format, EnumFormat), project)
            ElseIf TypeOf format Is BooleanFormat Then
                ret = GetStateTextsFromBooleanFormat(DirectCast(format, BooleanFormat), project)
            End If
            ' A list that is Nothing and an empty list are treated alike. The defaults are copied
            ' into a new list, so later edits never touch the caller's sequence.
            If ret Is Nothing OrElse ret.Count = 0 Then
                ret = New List(Of String)(defaultTexts)
            End If
            Return ret
        End Function
        Public Shared Function GetBinaryStatesFromFormat(format As PortFormat, project As Project) As List(Of String)
            Dim ret As List(Of String) = GetStatesFromFormat(format, project, {DefaultBinaryInactiveText, DefaultBinaryActiveText})
            ' For example, enum members A, B, C give A, B, and a single member X gives X, Active.
            If ret.Count = 1 Then
                ret.Add(DefaultBinaryActiveText)
            ElseIf ret.Count > 2 Then
                ret.RemoveRange(2, ret.Count - 2)
            End If
            Return ret
        End Function

        Private Shared Function GetStateTextsFromEnumFormat(format As EnumFormat, project As Project)
            Dim enuration As Enumeration = format.GetEnumeration(project)
            Dim ret As New List(Of String)
            ' If the enumeration cannot be resolved, the list stays empty and the caller
            ' substitutes defaults.
            If enuration IsNot Nothing Then
                For Each member As IEnumerationMember In enuration.Members
                    ret.Add(member.TextValue)
                Next
            End If
            Return ret
        End Function
        Private Shared Function GetStateTextsFromBooleanFormat(format As BooleanFormat, project As Project) As List(Of String)
            ' False comes first, matching the Inactive, Active order of the binary defaults.
            Return New List(Of String)({format.FalseText, format.TrueText})
        End Function
    End Class
End Namespace
