Imports System


''' <summary>
''' Chooses how a numeric property editor treats a null value. DoNothing is 0, and the other
''' members take implicit values in declaration order: GenerateOutOfRangeError = 1,
''' SaturateToMinValue = 2, SaturateToMaxValue = 3. Reordering or inserting members changes
''' these numbers.
''' </summary>
Public Enum NumericPropertyEditorNullMode As Integer


    ''' <summary>
    ''' When this enum value is set to the <see cref="NumericPropertyEditorNullMode"/> property, 
    ''' the null object is threated like a raw object from a conversion point of view.
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="NumericPropertyEditorNullMode"/>
    ''' </remarks>
    DoNothing = 0

    ''' <summary>
    ''' When this enum value is set to the <see cref="NumericPropertyEditorNullMode"/> property, 
    ''' the null object generates an out of range error.
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="NumericPropertyEditorNullMode"/>
    ''' </remarks>
    GenerateOutOfRangeError

    ''' <summary>
    ''' When this enum value is set to the <see cref="NumericPropertyEditorNullMode"/> property, 
    ''' the null object is replaced by the lowest value possible for the property editor 
    ''' <see cref="DataType"/> property when the <b>GetDataObject</b> method is called.
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="NumericPropertyEditorNullMode"/>
    ''' </remarks>
    SaturateToMinValue

    ''' <summary>
    ''' When this enum value is set to the <see cref="NumericPropertyEditorNullMode"/> property, 
    ''' the null object is replaced by the biggest value possible for the property editor 
    ''' <see cref="DataType"/> property when the <b>GetDataObject</b> method is called.
    ''' </summary>
    ''' <remarks>
    ''' <seealso cref="NumericPropertyEditorNullMode"/>
    ''' </remarks>
    SaturateToMaxValue

End Enum
