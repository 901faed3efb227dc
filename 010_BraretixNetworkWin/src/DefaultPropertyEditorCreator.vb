' Chooses the default editor control for a property by looking at its type, and offers the same
' choice through an interface that raises events so callers can observe the result. The shared
' method can be called directly, and SimplePropertyEditorInfo uses it as a fallback whenever the
' owner's creator returns Nothing.
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data

''' <summary>
''' This class creates default editors for the <see cref="MultiplePropertyEditor">MultiplePropertyEditor</see> (<see cref="PropertyEditor">PropertyEditor</see> objects)
''' that will be used to edit properties.
''' </summary>
Public Class DefaultPropertyEditorCreator : Implements IProperyEditorCreator

    Private Function IProperyEditorCreator_CreatePropertyEditor(prop As ObjectProperty) As PropertyEditor Implements IProperyEditorCreator.CreatePropertyEditor
        ' The default editor is built before the event, so handlers see a ready editor in the
        ' arguments.
        Dim e As New EditorCreatingEventArgs(prop, CreatePropertyEditor(prop))

        RaiseEvent EditorCreating(Me, e)
        ' A cancelled or empty result returns Nothing, and EditorCreated is then not raised.
        If Not e.Cancel AndAlso e.Editor IsNot Nothing Then
            RaiseEvent EditorCreated(Me, New EditorCreatedEventArgs(prop, e.Editor))
            Return e.Editor
        End If

        Return Nothing
    End Function
    Public Shared Function CreatePropertyEditor(prop As ObjectProperty) As PropertyEditor
        ' The enum check comes first, so an enum-backed property gets a list editor whatever its
        ' value type.
        If TypeOf prop Is IEnumMemberProvider Then
            Return New EnumPropertyEditor()
        ElseIf prop.ValueType Is GetType(Boolean) Then
            Dim propertyEditor = New BooleanPropertyEditor()
            propertyEditor.EditingStyle = BooleanEditingStyle.HorizontalRadioButtons
            Return propertyEditor
        ElseIf prop.ValueType Is GetType(String) Then
            Dim propertyEditor = New TextPropertyEditor()
            propertyEditor.AllowEmptyString = True
            Return propertyEditor
        Else
            ' Any value type other than Boolean or String reaches this branch and gets a numeric
            ' editor.
            Dim propertyEditor = New NumericPropertyEditor()
            propertyEditor.RangeVisible = IsRangeVisible(prop)
            propertyEditor.UnitsChangeable = False
            If TypeOf prop Is IPropertyWithUnits Then
                Dim propertyWithUnit = CType(prop, IPropertyWithUnits)
                propertyEditor.UnitsDisplayMode = If(propertyWithUnit.Units Is Nothing OrElse propertyWithUnit.Units.Id = Units.EngineeringUnits.NoUnits, UnitsDisplayMode.ShortName, UnitsDisplayMode.ShortName)
            Else
                ' A property without units has the units display hidden.
                propertyEditor.UnitsDisplayMode = UnitsDisplayMode.Hidden
            End If
            Return propertyEditor
        End If
    End Function
    Private Shared Function IsRangeVisible(prop As ObjectProperty) As Boolean
        If TypeOf prop Is ILimitedValue Then
            Dim limitedValue = CType(prop, ILimitedValue)
            ' A range is shown only when both limits lie strictly inside the Single range: limits
            ' of 0 and 100 give True, while a minimum equal to Single.MinValue gives False.
            If limitedValue.MinimumValue > Single.MinValue AndAlso limitedValue.MaximumValue < Single.MaxValue Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Public Event EditorCreating(sender As Object, e As EditorCreatingEventArgs) Implements IProperyEditorCreator.EditorCreating
    Public Event EditorCreated(sender As Object, e As EditorCreatedEventArgs) Implements IProperyEditorCreator.EditorCreated
End Class
