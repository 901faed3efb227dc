Imports System

Namespace Model.Enums

    ''' <summary>
    ''' Specifies if the data are accurate to be used by the process.
    ''' </summary>
    <Flags()>
    Public Enum SwitchDialogResults
        ''' <summary>
        ''' The data is valid.
        ''' </summary>
        Valid = 0

        ''' <summary>
        ''' Data can be repaired automatically.
        ''' </summary>
        ''' <remarks>CheckParam is called in automatically mode.</remarks>
        AutoFix = 1

        ''' <summary>
        ''' CheckParam should be called in manual mode to fix the data.
        ''' </summary>
        ManualFix = 2

        ''' <summary>
        ''' Save to device should be canceled.
        ''' </summary>
        NoSave = 4

        ''' <summary>
        ''' These bits combine with AutoFix, ManualFix and NoSave; Valid is zero, so test it by
        ''' equality, not HasFlag.
        ''' </summary>
        DoNothing = 8

        ''' <summary>
        ''' Own bit, so a failed auto fix can be reported together with other results.
        ''' </summary>
        FailedToAutoFix = 16
    End Enum

End Namespace
