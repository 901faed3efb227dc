' Declares a dialog form bound to a default layout document that reports a separate CustomResult
' value alongside its standard DialogResult.
Imports Braretix.Gpl.Layout.Default.Documents

Namespace Player

    '===========================================================================================
    Public Enum CustomResult
        ''' <summary>
        ''' None comes first, so it is the zero value and the default for an unassigned
        ''' CustomResult.
        ''' </summary>
        None
        OpenPlayer
        OpenProgram
    End Enum

    '===========================================================================================
    Public Interface IPlayerSupportForm

        ReadOnly Property DefaultLayoutDocument() As DefaultLayoutDocument

        ReadOnly Property CustomResult As CustomResult

        ''' <summary>
        ''' The owner is an IWin32Window, the type Form.ShowDialog accepts.
        ''' </summary>
        Function DisplayDialog(owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult

    End Interface

End Namespace
