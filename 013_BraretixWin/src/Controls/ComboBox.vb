Option Explicit On
Option Strict On

Namespace Controls

    Public Class ComboBox
        Inherits System.Windows.Forms.ComboBox

#Region " Private Declarations "

        ''' <summary>
        ''' Win32 identifier for the mouse wheel message.
        ''' </summary>
        Private Const WM_MOUSEWHEEL As Integer = &H20A
        ''' <summary>
        ''' False by default, so the combo box keeps the standard wheel behaviour until the property
        ''' is set.
        ''' </summary>
        Private _OnlyProcessMouseWheelWhenDropped As Boolean
#End Region

#Region " Public Properties "

        Public Property OnlyProcessMouseWheelWhenDropped As Boolean
            Get
                Return Me._OnlyProcessMouseWheelWhenDropped
            End Get
            Set(value As Boolean)
                Me._OnlyProcessMouseWheelWhenDropped = value
            End Set
        End Property
#End Region

#Region " Overridden Methods "
        ''' <summary>
        ''' Processes Windows messages.
        ''' </summary>
        ''' <param name="m">The Windows <see cref="T:System.Windows.Forms.Message" /> to process.</param>
        Protected Overrides Sub WndProc(ByRef m As Message)
            Select Case m.Msg
                ' With OnlyProcessMouseWheelWhenDropped set, a wheel message that arrives while
                ' the list is not both focused and dropped down is retargeted at the parent's
                ' handle, so the parent scrolls instead of the selection changing.
                Case ComboBox.WM_MOUSEWHEEL
                    'If the user preference is to only scroll when the drop down
                    If Me.OnlyProcessMouseWheelWhenDropped Then
                        'list is visible then just send it to the drop down
                        'list.
                        If Not (Me.Focused AndAlso Me.DroppedDown) Then
                            'Redirect the message to the parent
                            If Me.Parent.IsHandleCreated Then
                                ' Only the target handle is rewritten; the message still passes
                                ' through MyBase.WndProc below.
                                m.HWnd = Me.Parent.Handle
                            End If
                        End If
                    End If
            End Select
            MyBase.WndProc(m)
        End Sub

#End Region

    End Class

End Namespace
