Namespace Configuration.Common
    ''' <summary>
    ''' Special ValueSelect codes of an ISmartVueValueHolder. -1 already means no value; TextValue is
    ''' guessed at -2 (no file settles it).
    ''' </summary>
    Public Enum SmartVueValueSelect
        TextValue = -2
    End Enum
End Namespace
