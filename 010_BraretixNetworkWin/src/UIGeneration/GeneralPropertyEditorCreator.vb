' Chooses a property editor for an ObjectProperty by asking a list of callbacks in turn. It
' returns the first editor that is not Nothing and is not cancelled by an EditorCreating handler.
' Each accepted editor is named after the property, bound to it and announced through
' EditorCreated. Composite and collection editors receive this creator, so their nested properties
' are resolved with the same callbacks and events.
Imports Braretix.Shared.Properties
Imports Braretix.Win.Controls

Namespace UIGeneration
Public Class GeneralPropertyEditorCreator
    Implements IProperyEditorCreator

    Public Event EditorCreating As IProperyEditorCreator.EditorCreatingEventHandler Implements IProperyEditorCreator.EditorCreating
    Public Event EditorCreated As IProperyEditorCreator.EditorCreatedEventHandler Implements IProperyEditorCreator.EditorCreated


    ''' <summary>
    ''' The list order is the probe order, and index 0 is asked first.
    ''' </summary>
    Private m_PropertyEditorCallbacks As New List(Of Func(Of ObjectProperty, PropertyEditor))
    Public Sub New()
        RegisterPropertyEditorCreationCallback(AddressOf OnCheckForManageableCollectionEditorCreation)
        RegisterPropertyEditorCreationCallback(AddressOf OnCheckForCompositeEditorCreation)
        RegisterPropertyEditorCreationCallback(AddressOf OnCheckForNumericEditorCreation)
        RegisterPropertyEditorCreationCallback(AddressOf OnCheckForBooleanEditorCreation)
        RegisterPropertyEditorCreationCallback(AddressOf OnCheckForTextEditorCreation)
        RegisterPropertyEditorCreationCallback(AddressOf OnCheckForEnumEditorCreation)
        RegisterPropertyEditorCreationCallback(AddressOf OnCheckForUnitEditorCreation)
    End Sub

    ''' <summary>
    ''' Inserting at the front makes the newest callback win. The constructor's registrations are
    ''' asked in reverse order: unit, enum, text, boolean, numeric, composite and finally manageable
    ''' collection. Any callback registered later is asked before all of them.
    ''' </summary>
    Public Sub RegisterPropertyEditorCreationCallback(ByVal callback As Func(Of ObjectProperty, PropertyEditor))
        m_PropertyEditorCallbacks.Insert(0, callback)
    End Sub

    Public Function CreatePropertyEditor(ByVal prop As ObjectProperty) As PropertyEditor Implements IProperyEditorCreator.CreatePropertyEditor
        For Each callback In m_PropertyEditorCallbacks
            ' EditorCreating is raised for every callback, even one that returned Nothing. A
            ' cancelled or empty result moves on to the next callback.
            Dim args As New EditorCreatingEventArgs(prop, callback(prop))
            RaiseEvent EditorCreating(Me, args)
            If Not args.Cancel AndAlso args.Editor IsNot Nothing Then
                args.Editor.Name = prop.Name
                args.Editor.InheritObject = False
                args.Editor.BoundProperty = prop
                RaiseEvent EditorCreated(Me, New EditorCreatedEventArgs(prop, args.Editor))
                Return args.Editor
            End If
        Next
        ' Returns Nothing when no callback produced an accepted editor.
        Return Nothing
    End Function

    Private Function OnCheckForUnitEditorCreation(ByVal prop As ObjectProperty) As PropertyEditor
        ' A property typed as Object qualifies by its current value, so the choice can change with
        ' that value; the text and boolean checks follow the same pattern.
        If prop.ValueType Is GetType(Braretix.Network.Data.Units.EngineeringUnits) OrElse (prop.ValueType Is GetType(Object) AndAlso TypeOf prop.Value Is Braretix.Network.Data.Units.EngineeringUnits) Then
            Return New UnitPropertyEditor
        End If
        Return Nothing
    End Function

    Private Function OnCheckForEnumEditorCreation(ByVal prop As ObjectProperty) As PropertyEditor
        ' Three independent routes give the enum editor: a CustomEnumProviderAttribute, an enum
        ' value type, or a property object that provides enum members itself.
        If prop.HasAttribute(GetType(CustomEnumProviderAttribute), True) Then
            Return New EnumPropertyEditor()
        ElseIf prop.ValueType.IsEnum Then
            Return New EnumPropertyEditor()
        ElseIf TypeOf prop Is IEnumMemberProvider Then
            Return New EnumPropertyEditor()
        End If
        Return Nothing
    End Function

    Private Function OnCheckForTextEditorCreation(ByVal prop As ObjectProperty) As PropertyEditor
        If prop.ValueType Is GetType(String) OrElse (prop.ValueType Is GetType(Object) AndAlso TypeOf prop.Value Is String) Then
            Dim ed As New TextPropertyEditor
            ' Text properties accept an empty string.
            ed.AllowEmptyString = True
            Return ed
        End If
        Return Nothing
    End Function

    Private Function OnCheckForBooleanEditorCreation(ByVal prop As ObjectProperty) As PropertyEditor
        If prop.ValueType Is GetType(Boolean) OrElse (prop.ValueType Is GetType(Object) AndAlso TypeOf prop.Value Is Boolean) Then
            Return New BooleanPropertyEditor

        End If
        Return Nothing
    End Function
    Private Function OnCheckForNumericEditorCreation(ByVal prop As ObjectProperty) As PropertyEditor
        ' A value counts as numeric when its text form parses as a Double under the current
        ' culture. For example, an Integer 42 becomes "42" and qualifies, while String properties
        ' are taken earlier by the text check.
        If TypeOf prop.Value Is IConvertible Then
            Dim str = CType(prop.Value, String)
            Dim dvalue As Double = 0
            If Double.TryParse(str, dvalue) Then
                Return New NumericPropertyEditor
            End If

        End If
        Return Nothing
    End Function

    Private Function OnCheckForCompositeEditorCreation(ByVal prop As ObjectProperty) As PropertyEditor
        If prop.HasAttribute(Of GroupPropertiesAttribute)(True, True) Then
            Dim ce As New CompositePropertyEditor
            ce.PropertyEditorCreator = Me
            Return ce
        End If
        Return Nothing
    End Function

    Private Function OnCheckForManageableCollectionEditorCreation(ByVal prop As ObjectProperty) As PropertyEditor
        ' Requires both a list value and the attribute. Because this check is asked last, it
        ' applies only when no earlier check matched.
        If TypeOf prop.Value Is System.Collections.IList AndAlso prop.HasAttribute(Of ManageableCollectionAttribute)(True, True) Then
            Dim ce As New CollectionPropertyEditor
            ce.PropertyEditorCreator = Me
            Return ce
        End If
        Return Nothing
    End Function


End Class
End Namespace
