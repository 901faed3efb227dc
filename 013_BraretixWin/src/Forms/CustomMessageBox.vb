Imports System.Windows.Forms

Namespace Forms

    ''' <summary>
    ''' Custom message box
    ''' </summary>
    Public Class CustomMessageBox
        Inherits CustomMessageBoxCreationInfo

        ''' <summary>
        ''' The message to display
        ''' </summary>
        Public Property Text As String

        ''' <summary>
        ''' Create the message control based on the creation info
        ''' </summary>
        Protected Overrides Function CreateMessageControl(scalingHelper As ScalingHelper) As Control
            ' Each call builds a new label. GetMessageControl caches it, so the label is created
            ' once and reused until it is disposed.
            Return New MessageControl(Me, scalingHelper)
        End Function

        ''' <summary>
        ''' Custom message box message control
        ''' </summary>
        Private Class MessageControl
            Inherits Label

            Private ReadOnly Property CreationInfo As CustomMessageBox
            Private ReadOnly Property ScalingHelper As ScalingHelper

            Public Sub New(creationInfo As CustomMessageBox, scalingHelper As ScalingHelper)
                _CreationInfo = creationInfo
                _ScalingHelper = scalingHelper

                Me.AutoSize = True
                ' A maximum height of 0 leaves height unbounded, so long text wraps at the scaled
                ' width and the label grows downwards.
                Me.MaximumSize = New Drawing.Size(Me.ScalingHelper.ScaleWidth(CreationInfo.MessageControlMaxWidth), 0)
                Me.Text = CreationInfo.Text
            End Sub

        End Class

    End Class

End Namespace
