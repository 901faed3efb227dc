' Converts a block port format into the texts or numbered choices used to show its states.
' GetStatesFromFormat collects plain texts from an enum or boolean format and falls back to
' caller-supplied defaults when the format yields none. GetBinaryStatesFromFormat builds on it and
' trims or pads the result to exactly two texts. GetResourceFormatPropertyEnumMembers instead
' builds value/text pairs for property editors from enum, DRF and boolean formats, with a
' boolean-only mode that always returns two members.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.Common
Imports Shapes = Braretix.Gpl.Model.Shapes
Imports Blocks = Braretix.Gpl.Model.Shapes.Blocks

Namespace Configuration.ShortStack.ViewModel
    Public Class ShortStackEnumHelper
        ''' <summary>
        ''' Fallback labels for the false (0) and true (1) states when a format supplies none.
        ''' </summary>
        Public Const DefaultBinaryInactiveText As String = "Inactive"
        Public Const DefaultBinaryActiveText As String = "Active"

        Public Shared Function GetStatesFromFormat(ByVal format As Blocks.PortFormat, ByVal project As Project) As List(Of String)
            ' With an empty default list, an unsupported or empty format returns an empty list.
            Return GetStatesFromFormat(format, project, New List(Of String)())
        End Function

        ''' <summary>
        ''' Enum formats give one text per member and boolean formats give false then true. Any
        ''' other format, a null enumeration, or an enum with no members leaves the list empty, and
        ''' a new copy of defaultTexts is returned instead. A boolean format never falls back,
        ''' because it always produces two texts.
        ''' </summary>
        Public Shared Function GetStatesFromFormat(ByVal format As Blocks.PortFormat, ByVal project As Project, ByVal defaultTexts As IEnumerable(Of String)) As List(Of String)
            Dim stateTexts As List(Of String) = Nothing

            If (TypeOf format Is Blocks.EnumFormat) Then
                stateTexts = GetStateTextsFromEnumFormat(DirectCast(format, Blocks.EnumFormat), project)
            ElseIf (TypeOf format Is Blocks.BooleanFormat) Then
                stateTexts = GetStateTextsFromBooleanFormat(DirectCast(format, Blocks.BooleanFormat), project)
            End If
            If (stateTexts Is Nothing OrElse stateTexts.Count = 0) Then
                stateTexts = New List(Of String)(defaultTexts)
            End If
            Return stateTexts
        End Function

        Public Shared Function GetResourceFormatPropertyEnumMembers(ByVal format As Blocks.PortFormat, project As Project, isBooleanOnly As Boolean) As List(Of [Shared].Properties.PropertyEnumMember)
            Dim propEnumMembers As New List(Of [Shared].Properties.PropertyEnumMember)

            ' Boolean-only mode always yields exactly two members, 0 and 1. It uses the format's
            ' false/true texts for a BooleanFormat and Inactive/Active for every other format,
            ' including enum and DRF formats.
            Select Case isBooleanOnly
                Case True
                    If (TypeOf format Is Blocks.BooleanFormat) Then
                        propEnumMembers.Add(New [Shared].Properties.PropertyEnumMember(0, DirectCast(format, Blocks.BooleanFormat).FalseText))
                        propEnumMembers.Add(New [Shared].Properties.PropertyEnumMember(1, DirectCast(format, Blocks.BooleanFormat).TrueText))
                    Else
                        propEnumMembers.Add(New [Shared].Properties.PropertyEnumMember(0, ShortStackEnumHelper.DefaultBinaryInactiveText))
                        propEnumMembers.Add(New [Shared].Properties.PropertyEnumMember(1, ShortStackEnumHelper.DefaultBinaryActiveText))
                    End If
                Case Else
                    If (TypeOf format Is Blocks.EnumFormat) Then
                        Dim enumeration As CustomEnumerations.Enumeration = DirectCast(format, Blocks.EnumFormat).GetEnumeration(project)

                        If (enumeration IsNot Nothing) Then
                            ' Fixed members keep their NumericValue. A range member contributes
                            ' one entry at its StartValue, so a range 10–20 labelled "Mid" appears
                            ' once as 10. Other member kinds are skipped.
                            For Each item As CustomEnumerations.IEnumerationMember In enumeration.Members
                                If (TypeOf item Is CustomEnumerations.FixedValueEnumerationMember) Then
                                    propEnumMembers.Add(New [Shared].Properties.PropertyEnumMember(DirectCast(item, CustomEnumerations.FixedValueEnumerationMember).NumericValue, item.TextValue))
                                ElseIf (TypeOf item Is CustomEnumerations.RangeEnumerationMember) Then
                                    propEnumMembers.Add(New [Shared].Properties.PropertyEnumMember(DirectCast(item, CustomEnumerations.RangeEnumerationMember).StartValue, item.TextValue))
                                End If
                            Next
                        End If
                    ElseIf (TypeOf format Is Blocks.DrfFormat) Then
                        If (TypeOf DirectCast(format, Blocks.DrfFormat).Format.TypeRootNode Is Braretix.Network.Data.Lon.Drf.EnumTreeNode) Then
                            Dim propEnumer As [Shared].Properties.IEnumMemberProvider
                            ' For a DRF type whose root is an EnumTreeNode, that node supplies the
                            ' members and its list replaces the empty one; any other DRF type
                            ' gives no members.
                            propEnumer = DirectCast(format, Blocks.DrfFormat).Format.TypeRootNode
                            propEnumMembers = propEnumer.GetMembers()
                        End If
                    ElseIf (TypeOf format Is Blocks.BooleanFormat) Then
                        propEnumMembers.Add(New [Shared].Properties.PropertyEnumMember(0, DirectCast(format, Blocks.BooleanFormat).FalseText))
                        propEnumMembers.Add(New [Shared].Properties.PropertyEnumMember(1, DirectCast(format, Blocks.BooleanFormat).TrueText))
                    End If
            End Select
            ' Any format type not matched above returns an empty list.
            Return propEnumMembers
        End Function

        ''' <summary>
        ''' Always returns exactly two texts. GetStatesFromFormat never returns an empty list here,
        ''' because an empty result becomes the two defaults. A single text gets "Active" appended,
        ''' and extra texts are cut off, so Off, Low, High becomes Off, Low.
        ''' </summary>
        Public Shared Function GetBinaryStatesFromFormat(ByVal format As Blocks.PortFormat, ByVal project As Project) As List(Of String)
            Dim stateTexts As List(Of String) = GetStatesFromFormat(format, project, New String() {ShortStackEnumHelper.DefaultBinaryInactiveText, ShortStackEnumHelper.DefaultBinaryActiveText})

            If (stateTexts.Count = 1) Then
                stateTexts.Add(ShortStackEnumHelper.DefaultBinaryActiveText)
            ElseIf (stateTexts.Count > 2) Then
                stateTexts.RemoveRange(2, stateTexts.Count - 2)
            End If
            Return stateTexts
        End Function

        Private Shared Function GetStateTextsFromEnumFormat(ByVal format As Blocks.EnumFormat, ByVal project As Project)
            ' A null enumeration returns an empty list, which makes GetStatesFromFormat fall back
            ' to its defaults.
            Dim enumeration As CustomEnumerations.Enumeration = format.GetEnumeration(project)
            Dim stateTexts As New List(Of String)

            If (enumeration IsNot Nothing) Then
                Dim itemText As String = String.Empty

                For Each item As CustomEnumerations.IEnumerationMember In enumeration.Members
                    stateTexts.Add(item.TextValue)
                Next
            End If
            Return stateTexts
        End Function

        Private Shared Function GetStateTextsFromBooleanFormat(ByVal format As Blocks.BooleanFormat, ByVal project As Project) As List(Of String)
            ' The order is false then true, matching values 0 and 1 used for boolean members
            ' elsewhere in this class.
            Return New List(Of String)(New String() {format.FalseText, format.TrueText})
        End Function
    End Class
End Namespace
