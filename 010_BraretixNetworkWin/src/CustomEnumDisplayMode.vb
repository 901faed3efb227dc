''' <summary>
''' Define the way custom enum values will be displayed.
''' </summary>
''' <remarks>
''' <para>
''' The way custom enums can be displayed in a property editor control.
''' </para>
''' </remarks>
Public Enum CustomEnumDisplayMode As Integer

    ''' <summary>
    ''' Show the enum's member name.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    MemberName = 0

    ''' <summary>
    ''' Show the enum custom name.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    CustomName = 1

    ''' <summary>
    ''' Show the enum's numeric value.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    NumericValue = 2

    ''' <summary>
    ''' Show a representation of the enum data object.
    ''' </summary>
    ''' <remarks>
    ''' A representation of the data object consists in formating the data in a 
    ''' string following the design given by the custom enum. Then, if data contains
    ''' string enum values, the custom name associated with the string value is used.
    ''' Otherwise, the data is casted to an integer value and then formatted into a
    ''' string value.
    ''' </remarks>
    DataObject = 3

End Enum
