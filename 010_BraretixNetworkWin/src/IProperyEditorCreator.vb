Imports System
Imports Braretix.Shared.Properties


''' <summary>
''' Describes an interface that can create property editor controls on demand
''' </summary>
''' <remarks>
''' The main goal of this interface is to provide a structure in order to generate 
''' property editor controls.
''' </remarks>
Public Interface IProperyEditorCreator

    ''' <summary>
    ''' Occurs before an editor is created.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Event EditorCreating(ByVal sender As Object, ByVal e As EditorCreatingEventArgs)


    ''' <summary>
    ''' Occurs after an editor is created.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Event EditorCreated(ByVal sender As Object, ByVal e As EditorCreatedEventArgs)


    ''' <summary>
    ''' Generates a new PropertyEditor control
    ''' </summary>
    ''' <returns>A new <see cref="PropertyEditor"></see> control</returns>
    ''' <remarks>
    ''' <seealso cref="PropertyEditor"></seealso>
    ''' </remarks>
    Function CreatePropertyEditor(ByVal prop As ObjectProperty) As PropertyEditor

End Interface
