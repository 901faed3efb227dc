''' <summary>
''' Defines an <see cref="Action"/> when a <b>CheckBox</b> is checked or unchecked.
''' </summary>
''' <remarks></remarks>
Public Enum CheckBoxControlAction
    ''' <summary>
    ''' None takes the value 0, so a field never assigned acts as None. The others count upward from
    ''' 1 in declaration order.
    ''' </summary>
    [None]
    ''' <summary>
    ''' Enables the associated control when checked.
    ''' </summary>
    ''' <remarks></remarks>
    EnabledWhenChecked
    ''' <summary>
    ''' Enables the associated control when unchecked.
    ''' </summary>
    ''' <remarks></remarks>
    EnabledWhenUnhecked
    ''' <summary>
    ''' Makes the associated control visible when checked.
    ''' </summary>
    ''' <remarks></remarks>
    VisibleWhenChecked
    ''' <summary>
    ''' Makes the associated control visible when unchecked.
    ''' </summary>
    ''' <remarks></remarks>
    VisibleWhenUnchecked
End Enum
