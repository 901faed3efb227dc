Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace UIPlatforms

    ''' <summary>
    ''' The state texts of a binary or multi-state value, read from the format of its resource.
    ''' </summary>
    Public NotInheritable Class EnumStatesHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The member texts of an enumeration format in member order, or the false and true texts
        ''' of a boolean format. Any other format (or none) has no states.
        ''' </summary>
        Public Shared Function GetStatesFromFormat(ByVal format As PortFormat, ByVal project As Project) As List(Of String)
            Dim states As New List(Of String)
            If TypeOf format Is EnumFormat Then
                Dim enumeration As CustomEnumerations.Enumeration = CType(format, EnumFormat).GetEnumeration(project)
                If enumeration IsNot Nothing Then
                    For Each member As CustomEnumerations.IEnumerationMember In enumeration.Members
                        states.Add(member.TextValue)
                    Next
                End If
            ElseIf TypeOf format Is BooleanFormat Then
                states.AddRange(GetBinaryStatesFromFormat(format, project))
            End If
            Return states
        End Function

        ''' <summary>
        ''' The inactive then active texts: those of a boolean format, else the first two states of
        ''' an enumeration format.
        ''' </summary>
        Public Shared Function GetBinaryStatesFromFormat(ByVal format As PortFormat, ByVal project As Project) As List(Of String)
            If TypeOf format Is BooleanFormat Then
                Return New List(Of String) From {CType(format, BooleanFormat).FalseText, CType(format, BooleanFormat).TrueText}
            End If
            Return GetStatesFromFormat(format, project).Take(2).ToList
        End Function

    End Class

End Namespace
