' Builds property editors for port formats. The public overload checks the runtime type of a
' PortFormat and hands it to a private builder, which returns a numeric, boolean or enum editor.
' IsRangeInfinite decides whether a numeric editor shows its range, and treats the Single extremes
' as meaning no range. A type converter at the end shows one fixed prompt for any value.
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data

Namespace UIPlatforms
Public Class EditorGenerator
    ''' <summary>
    ''' Passing Single.MinValue and Single.MaxValue makes IsRangeInfinite return True, so any
    ''' numeric editor built from this overload hides its range.
    ''' </summary>
    Public Shared Function GenerateEditorFromFormat(ByVal project As Project, ByVal format As PortFormat) As PropertyEditor
        ' Generate with extreme min/max values, which are considered as no range

        Return GenerateEditorFromFormat(project, format, Single.MinValue, Single.MaxValue)
    End Function

    Public Shared Function GenerateEditorFromFormat(ByVal project As Project, ByVal format As PortFormat, ByVal minValue As Double, ByVal maxValue As Double) As PropertyEditor
        ' Select Case True takes the first case whose type test matches. A format of none of these
        ' types gets a plain numeric editor with its units hidden.
        Select Case True
            Case TypeOf format Is ConstantTextFormat
                Return GenerateEditorFromTextFormat(CType(format, ConstantTextFormat), minValue, maxValue)

            Case TypeOf format Is BooleanFormat
                Return GenerateEditorFromBooleanFormat(CType(format, BooleanFormat))

            Case TypeOf format Is EnumFormat
                Return GenerateEditorFromEnumFormat(project, CType(format, EnumFormat))

            Case TypeOf format Is DrfFormat
                Return GenerateEditorFromDrfFormat(project, CType(format, DrfFormat), minValue, maxValue)

            Case TypeOf format Is EngineeringUnitsFormat
                Return GenerateEngineeringUnitEditor(CType(format, EngineeringUnitsFormat), minValue, maxValue)

            Case Else
                Return New NumericPropertyEditor With {.MinimumValue = minValue, .MaximumValue = maxValue, .RangeVisible = Not IsRangeInfinite(minValue, maxValue), .UnitsDisplayMode = UnitsDisplayMode.Hidden}

        End Select
    End Function

    Private Shared Function GenerateEditorFromTextFormat(ByVal format As ConstantTextFormat, ByVal minValue As Double, ByVal maxValue As Double) As PropertyEditor
        Return New NumericPropertyEditor With {.CustomUnits = format.Text, .MinimumValue = minValue, .MaximumValue = maxValue, .UnitsChangeable = False, .RangeVisible = Not IsRangeInfinite(minValue, maxValue)}
    End Function

    Private Shared Function GenerateEditorFromBooleanFormat(ByVal format As BooleanFormat) As PropertyEditor
        Return New BooleanPropertyEditor With {.EditingStyle = BooleanEditingStyle.ComboBox, .OnText = format.TrueText, .OffText = format.FalseText}
    End Function

    Private Shared Function GenerateEditorFromDrfFormat(ByVal project As Project, ByVal format As DrfFormat, ByVal minValue As Double, ByVal maxValue As Double) As PropertyEditor
        ' Only drfFormatInfo is switched to default units below. The enum check and the member
        ' list read format.Format directly.
        Dim drfFormatInfo As Network.Data.Lon.TypeFormatInfo = format.Format.Clone

        ' When AutoSelect is on, a US project gets the default US units, and any other measurement
        ' system gets the default SI units.
        If format.AutoSelect Then
            ' Get the type from the project measurement system
            If project.MeasurementSystem = Network.Data.MeasurementSystem.US Then
                drfFormatInfo.ChangeToDefaultUS()
            Else
                drfFormatInfo.ChangeToDefaultSI()
            End If
        End If

        Dim newEditor As PropertyEditor = Nothing
        ' An enum root node gives an editable enum editor whose items use the member name for both
        ' texts and the numeric value as the value. In that case minValue and maxValue are not
        ' used.
        If TypeOf format.Format.TypeRootNode Is Network.Data.Lon.Drf.EnumTreeNode Then
            Dim enumEditor As New EnumPropertyEditor

            For Each member As PropertyEnumMember In CType(format.Format.TypeRootNode, Global.Braretix.Shared.Properties.IEnumMemberProvider).GetMembers
                enumEditor.CustomEnumItems.Add(New CustomEnumItem(member.NumericValue, member.Name, member.Name))
            Next

            enumEditor.AllowEditing = True

            newEditor = enumEditor
        Else
            newEditor = New NumericPropertyEditor With {.CustomUnits = drfFormatInfo.Units, .MinimumValue = minValue, .MaximumValue = maxValue, .UnitsChangeable = False, .RangeVisible = Not IsRangeInfinite(minValue, maxValue)}
        End If


        Return newEditor
    End Function

    Private Shared Function GenerateEditorFromEnumFormat(ByVal project As Project, ByVal format As EnumFormat) As PropertyEditor
        Dim newEditor As New EnumPropertyEditor

        ' If GetEnumeration returns Nothing, the editor comes back with no items but still
        ' editable.
        If Not format.GetEnumeration(project) Is Nothing Then
            For Each member As CustomEnumerations.IEnumerationMember In format.GetEnumeration(project).Members
                ' Any member that is not fixed-value is converted to RangeEnumerationMember. A
                ' member of neither type makes that conversion throw.
                If TypeOf member Is CustomEnumerations.FixedValueEnumerationMember Then
                    Dim fixedMember As CustomEnumerations.FixedValueEnumerationMember = member
                    newEditor.CustomEnumItems.Add(New CustomEnumItem(fixedMember.NumericValue, fixedMember.TextValue, fixedMember.TextValue))
                Else
                    Dim rangeMember As CustomEnumerations.RangeEnumerationMember = member
                    ' A range item stores StartValue and its label shows the half-open interval.
                    ' For example, text "Low" with start 0 and end 10 gives "Low (>=0 and <10)"
                    ' with value 0.
                    Dim text As String = String.Format("{0} (>={1} and <{2})", member.TextValue, rangeMember.StartValue, rangeMember.EndValue)
                    newEditor.CustomEnumItems.Add(New CustomEnumItem(rangeMember.StartValue, text, text))
                End If
            Next
        End If

        newEditor.AllowEditing = True

        Return newEditor
    End Function

    Private Shared Function GenerateEngineeringUnitEditor(ByVal format As EngineeringUnitsFormat, ByVal minValue As Double, ByVal maxValue As Double) As PropertyEditor
        Return New NumericPropertyEditor With {.CustomUnits = format.Units.ShortName, .MinimumValue = minValue, .MaximumValue = maxValue, .UnitsChangeable = False, .RangeVisible = Not IsRangeInfinite(minValue, maxValue)}
    End Function

    ''' <summary>
    ''' Determines if the min and max values are set to extreme values which are considered infinite
    ''' </summary>
    ''' <param name="minValue">Min value</param>
    ''' <param name="maxValue">Max value</param>
    ''' <returns>True or False</returns>
    ''' <remarks>Used by the static methods that are generating editors</remarks>
    Private Shared Function IsRangeInfinite(ByVal minValue As Double, ByVal maxValue As Double) As Boolean
        ' Both bounds must sit at the extremes. For example, min = Single.MinValue with max = 100
        ' returns False, so the range is shown. Because the parameters are Double, bounds beyond
        ' the Single range also count as infinite.
        Return minValue <= Single.MinValue AndAlso maxValue >= Single.MaxValue
    End Function
End Class

Public Class ClickToEditTypeConverter
    Inherits ComponentModel.TypeConverter
    ''' <summary>
    ''' Ignores context, culture, value and destinationType, and always returns the same prompt
    ''' text.
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal context As ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        Return "Click to edit..."
    End Function
End Class

End Namespace
