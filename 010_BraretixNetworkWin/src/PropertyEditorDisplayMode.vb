Imports System

Imports Braretix.Shared.Properties

''' <summary>
''' Specifies the display mode of the value editor of a <see cref="PropertyEditor"/> instance.
''' </summary>
''' <remarks>
''' <para>
''' This enumeration is used in order to define the style of the value editor when binded 
''' to a given property data.
''' </para>
''' <para>
''' See <see cref="PropertyEditor.Display"/> for futher information.
''' </para>
''' </remarks>
''' <seealso cref="PropertyEditor.Display"></seealso>
Public Enum PropertyEditorDisplayMode As Integer

    Standard = 0

    ''' <summary>
    ''' The brackets are needed because ReadOnly is a Visual Basic keyword. Code refers to this
    ''' member as PropertyEditorDisplayMode.Readonly.
    ''' </summary>
    [Readonly] = 1

    Label = 2

    ''' <summary>
    ''' The value is shown as text laid out horizontally (value guessed: no file settles it).
    ''' </summary>
    TextualHorizontal = 3

End Enum
