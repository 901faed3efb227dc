Namespace Configuration.Common
    ''' <summary>
    ''' Special SmartVueScene.Precision values: 0 to 6 are digits and 7 is PrecisionAuto, so
    ''' TextNumerical is guessed at 8 (no file settles it).
    ''' </summary>
    Public Enum SmartVueDisplayPrecision
        TextNumerical = 8
    End Enum
End Namespace
