' Describes a single dialog button (text, result, default roles, mnemonic use) and maps each
' standard MessageBoxButtons value to a ready-made set of one to three such descriptions. The
' arrays it builds fit the one-to-three limit that CustomMessageBoxCreationInfo.Buttons enforces,
' and that property falls back on the OK set when given Nothing.
Imports System.Windows.Forms

Namespace Forms

    ''' <summary>
    ''' Info to define which button to display
    ''' </summary>
    Public Class CustomMessageBoxButtonInfo

        ''' <summary>
        ''' The button text
        ''' </summary>
        Public Property Text As String

        ''' <summary>
        ''' The dialog result
        ''' </summary>
        Public Property Result As DialogResult = DialogResult.None

        ''' <summary>
        ''' Whether or not this button is the default 'accept' button
        ''' </summary>
        Public Property IsDefaultAccept As Boolean

        ''' <summary>
        ''' Whether or not this button is the default 'cancel' button
        ''' </summary>
        Public Property IsDefaultCancel As Boolean

        ''' <summary>
        ''' Whether or not this button text supports mnemonics
        ''' </summary>
        Public Property UseMnemonic As Boolean

        ''' <summary>
        ''' Each call builds new instances, so a caller may change one set without affecting any
        ''' other. The first button is always the default accept button, and Cancel never gets a
        ''' mnemonic.
        ''' </summary>
        Public Shared Function From(buttons As MessageBoxButtons) As CustomMessageBoxButtonInfo()
            Select Case buttons
                ' With a single button, both Enter and Escape must close the dialog, so the OK
                ' button is marked both default accept and default cancel.
                Case MessageBoxButtons.OK
                    Return {
                        New CustomMessageBoxButtonInfo() With {.Text = "OK", .Result = DialogResult.OK, .IsDefaultAccept = True, .IsDefaultCancel = True}
                    }
                Case MessageBoxButtons.OKCancel
                    Return {
                        New CustomMessageBoxButtonInfo() With {.Text = "OK", .Result = DialogResult.OK, .IsDefaultAccept = True},
                        New CustomMessageBoxButtonInfo() With {.Text = "Cancel", .Result = DialogResult.Cancel, .IsDefaultCancel = True}
                    }
                ' None of these three buttons is marked default cancel, so no button is chosen as
                ' the cancel button for this set.
                Case MessageBoxButtons.AbortRetryIgnore
                    Return {
                        New CustomMessageBoxButtonInfo() With {.Text = "&Abort", .Result = DialogResult.Abort, .IsDefaultAccept = True, .UseMnemonic = True},
                        New CustomMessageBoxButtonInfo() With {.Text = "&Retry", .Result = DialogResult.Retry, .UseMnemonic = True},
                        New CustomMessageBoxButtonInfo() With {.Text = "&Ignore", .Result = DialogResult.Ignore, .UseMnemonic = True}
                    }
                ' Cancel keeps plain text with UseMnemonic False, so only Yes and No get Alt
                ' shortcuts.
                Case MessageBoxButtons.YesNoCancel
                    Return {
                        New CustomMessageBoxButtonInfo() With {.Text = "&Yes", .Result = DialogResult.Yes, .IsDefaultAccept = True, .UseMnemonic = True},
                        New CustomMessageBoxButtonInfo() With {.Text = "&No", .Result = DialogResult.No, .UseMnemonic = True},
                        New CustomMessageBoxButtonInfo() With {.Text = "Cancel", .Result = DialogResult.Cancel, .IsDefaultCancel = True}
                    }
                Case MessageBoxButtons.YesNo
                    Return {
                        New CustomMessageBoxButtonInfo() With {.Text = "&Yes", .Result = DialogResult.Yes, .IsDefaultAccept = True, .UseMnemonic = True},
                        New CustomMessageBoxButtonInfo() With {.Text = "&No", .Result = DialogResult.No, .IsDefaultCancel = True, .UseMnemonic = True}
                    }
                Case MessageBoxButtons.RetryCancel
                    Return {
                        New CustomMessageBoxButtonInfo() With {.Text = "&Retry", .Result = DialogResult.Retry, .IsDefaultAccept = True, .UseMnemonic = True},
                        New CustomMessageBoxButtonInfo() With {.Text = "Cancel", .Result = DialogResult.Cancel, .IsDefaultCancel = True}
                    }
                ' Values outside the six handled cases throw, naming the buttons parameter.
                Case Else
                    Throw New ArgumentException(String.Format("Unsupported {0} value", NameOf(MessageBoxButtons)), NameOf(buttons))
            End Select
        End Function

    End Class

End Namespace
