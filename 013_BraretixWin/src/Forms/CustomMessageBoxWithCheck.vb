' Adds a checkbox under the message text of a custom message box, and keeps the checkbox state on
' the creation info object. CreateMessageControl builds a private panel that stacks the label, a
' spacer and the checkbox from top to bottom. Each toggle is written straight back to IsChecked,
' so the caller reads the final choice from the same object after the dialog closes.
Imports System.Windows.Forms

Namespace Forms

    ''' <summary>
    ''' Some information for a custom message box with check
    ''' </summary>
    Public Class CustomMessageBoxWithCheck
        Inherits CustomMessageBox

        ''' <summary>
        ''' The text of the check
        ''' </summary>
        Public Property CheckText As String

        ''' <summary>
        ''' Whether or not the check is checked
        ''' </summary>
        Public Property IsChecked As Boolean

        ''' <summary>
        ''' Create the message control based on the creation info
        ''' </summary>
        Protected Overrides Function CreateMessageControl(scalingHelper As ScalingHelper) As Control
            ' Called through GetMessageControl in the base class, which caches the result until
            ' the control is disposed.
            Return New MessageControl(Me, scalingHelper)
        End Function

        ''' <summary>
        ''' Custom message box message control
        ''' </summary>
        Private Class MessageControl
            Inherits Panel

            ''' <summary>
            ''' Shared with the caller, and written back to by the CheckedChanged handler.
            ''' </summary>
            Private ReadOnly CreationInfo As CustomMessageBoxWithCheck
            Private ReadOnly _ScalingHelper As ScalingHelper
            Private ReadOnly _Label As Label
            Private ReadOnly _Spacer As Panel
            Private ReadOnly _Check As CheckBox

            Private ReadOnly Property ScalingHelper As ScalingHelper
                Get
                    Return _ScalingHelper
                End Get
            End Property

            Private ReadOnly Property Label As Label
                Get
                    Return _Label
                End Get
            End Property

            Private ReadOnly Property Spacer As Panel
                Get
                    Return _Spacer
                End Get
            End Property

            Private ReadOnly Property Check As CheckBox
                Get
                    Return _Check
                End Get
            End Property

            Public Sub New(creationInfo As CustomMessageBoxWithCheck, scalingHelper As ScalingHelper)
                Me.CreationInfo = creationInfo
                _ScalingHelper = scalingHelper
                Me.AutoSize = True
                Me.AutoSizeMode = AutoSizeMode.GrowAndShrink

                ' A MaximumSize height of 0 leaves the height unlimited, so long text wraps at the
                ' scaled width and grows downward.
                _Label = New Label() With {
                    .Text = Me.CreationInfo.Text,
                    .Dock = DockStyle.Top,
                    .AutoSize = True,
                    .MaximumSize = New Drawing.Size(Me.ScalingHelper.ScaleWidth(Me.CreationInfo.MessageControlMaxWidth), 0)
                }

                ' The 15-unit gap is scaled the same way as the widths, so it keeps its proportion
                ' at higher DPI.
                _Spacer = New Panel() With {.Height = scalingHelper.ScaleHeight(15), .Dock = DockStyle.Top}

                _Check = New CheckBox() With {
                    .Checked = Me.CreationInfo.IsChecked,
                    .Text = Me.CreationInfo.CheckText,
                    .Dock = DockStyle.Top,
                    .AutoSize = True,
                    .MaximumSize = New Drawing.Size(Me.ScalingHelper.ScaleWidth(Me.CreationInfo.MessageControlMaxWidth), 0)
                }
                ' The handler updates IsChecked on every change, so no extra step is needed when
                ' the dialog closes.
                AddHandler Check.CheckedChanged, Sub(s, e)
                                                     Me.CreationInfo.IsChecked = Check.Checked
                                                 End Sub

                Me.Controls.Add(Label)
                Me.Controls.Add(Spacer)
                Me.Controls.Add(Check)

                ' Top docking lays out from the last control in the collection, so bringing each
                ' to front in turn leaves Label on top, then Spacer, then Check.
                Label.BringToFront()
                Spacer.BringToFront()
                Check.BringToFront()
            End Sub

            ''' <summary>
            ''' The width is the wider of label and checkbox, capped at the scaled maximum; e.g. 300
            ''' and 420 against a cap of 387 gives 387. The height comes from the panel's own
            ''' auto-size layout.
            ''' </summary>
            Public Overrides Function GetPreferredSize(proposedSize As Drawing.Size) As Drawing.Size
                Dim labelPreferredSize = Label.GetPreferredSize(proposedSize)
                Dim checkPreferredSize = Check.GetPreferredSize(proposedSize)
                Dim preferredWidth = Math.Min(Math.Max(labelPreferredSize.Width, checkPreferredSize.Width), Me.ScalingHelper.ScaleWidth(Me.CreationInfo.MessageControlMaxWidth))
                Return New Drawing.Size(preferredWidth, MyBase.GetPreferredSize(proposedSize).Height)
            End Function

        End Class

    End Class

End Namespace
