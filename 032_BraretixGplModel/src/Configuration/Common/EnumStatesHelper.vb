Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.CustomEnumerations

Namespace Configuration.Common

    ''' <summary>
    ''' Gives the state texts a resource's format shows, in state order.
    ''' </summary>
    Public NotInheritable Class EnumStatesHelper

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A boolean format gives its false then true texts; an enumeration format gives the texts
        ''' of its enumeration's members. Any other format, or an enumeration the project does not
        ''' hold, gives an empty list.
        ''' </summary>
        Public Shared Function GetStatesFromFormat(ByVal format As PortFormat, ByVal project As Project) As List(Of String)
            Dim states As New List(Of String)

            If TypeOf format Is BooleanFormat Then
                Dim booleanFormat As BooleanFormat = DirectCast(format, BooleanFormat)
                states.Add(booleanFormat.FalseText)
                states.Add(booleanFormat.TrueText)
            ElseIf TypeOf format Is EnumFormat AndAlso project IsNot Nothing Then
                Dim enumeration As Enumeration = DirectCast(format, EnumFormat).GetEnumeration(project)
                If enumeration IsNot Nothing Then
                    For Each member As IEnumerationMember In enumeration.Members
                        states.Add(member.TextValue)
                    Next
                End If
            End If

            Return states
        End Function

        ''' <summary>
        ''' The states of the format, or a copy of the default texts when the format gives none.
        ''' </summary>
        Public Shared Function GetStatesFromFormat(ByVal format As PortFormat, ByVal project As Project, ByVal ParamArray defaultTexts() As String) As List(Of String)
            Dim states As List(Of String) = GetStatesFromFormat(format, project)
            Return If(states.Count = 0, New List(Of String)(defaultTexts), states)
        End Function

        ''' <summary>
        ''' The inactive then active texts: those of a boolean format, else the first two states of
        ''' an enumeration format.
        ''' </summary>
        Public Shared Function GetBinaryStatesFromFormat(ByVal format As PortFormat, ByVal project As Project) As List(Of String)
            Return GetStatesFromFormat(format, project).Take(2).ToList
        End Function

    End Class

End Namespace
