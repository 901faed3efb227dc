' A user control for editing an appointment's start and end times, with properties that enable the
' time panel and show or hide a default-value control. On load it applies the shared theme colours
' and sets both editors to the current time. Mouse and arrow-key events on either editor go to
' AdjustSpinIncrement, which picks the spin step from the caret or selection position.
' SetTimeFormat switches both input masks and stores the 24-hour flag that this step choice reads.
Imports Braretix.Shared.Runtime

Public Class AppointmentEditor

    Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.UI)

    Public Const MaxSizeHeight As Integer = 155
    Public Const MinSizeHeight As Integer = 150

    ''' <summary>
    ''' Set only by SetTimeFormat and False until it is called, so the 12-hour branches apply by
    ''' default.
    ''' </summary>
    Private m_TimeOn24Hours As Boolean

    Public Property EnableTimeValue() As Boolean
        Get
            Return PanelPaddingGroupBox.Enabled
        End Get
        Set(ByVal value As Boolean)
            PanelPaddingGroupBox.Enabled = value
        End Set
    End Property

    Public Property EnableDefaultValue() As Boolean
        Get
            Return ScheduleDefaultValue1.Visible
        End Get
        Set(ByVal value As Boolean)
            ScheduleDefaultValue1.Visible = value
        End Set
    End Property

#Region " Component state "

    Private Sub AppointmentEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = Tool.Color.BackColor
        Me.PanelBorderBase.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.PanelBorderBase.Appearance.BorderColor = Tool.Color.BorderColor

        Me.DateTimeEditorStartTime.DateTime = DateTime.Now
        Me.DateTimeEditorStartTime.Value = DateTime.Now

        Me.DateTimeEditorEndTime.DateTime = DateTime.Now
        Me.DateTimeEditorEndTime.Value = DateTime.Now

        ' The background-colour hook runs only when one is registered for this control type.
        If (CustomizablePropertyManager.Exists(Me.GetType(), "BackgroundColor")) Then
            CustomizablePropertyManager.InvokeMethod("BackgroundColor", Me)
        End If
    End Sub

#End Region

#Region " Spin increment "

    ' BugZID 12708
    Private Sub DateTimeEditorStartTime_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DateTimeEditorStartTime.MouseUp, DateTimeEditorEndTime.MouseUp
        AdjustSpinIncrement(sender)
    End Sub
    ''' <summary>
    ''' NumPad4 and NumPad6 move the caret like arrows only when NumLock is off, so only then does
    ''' the increment need recomputing.
    ''' </summary>
    Private Sub DateTimeEditorEndTime_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DateTimeEditorEndTime.KeyUp, DateTimeEditorStartTime.KeyUp
        Select Case e.KeyCode
            Case Keys.Left, Keys.Right
                AdjustSpinIncrement(sender)
            Case Keys.NumPad4, Keys.NumPad6
                If My.Computer.Keyboard.NumLock = False Then
                    AdjustSpinIncrement(sender)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' The handlers pass their sender here, so they must only be attached to date-time editors.
    ''' </summary>
    Private Sub AdjustSpinIncrement(ByVal value As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor)
        If (value.SelectionStart >= 0) Then
            ' Builds a bitmask with one bit for each caret position 0–7 of the "hh:mm tt" text. A
            ' caret at 3 with no selection gives 8, which means 10-minute steps. Selecting "mm"
            ' (start 3, length 2) gives 8 Or 16 = 24, which means 15 minutes. Positions past 7 add
            ' nothing.
            Dim selection As Integer = 0
            If (value.SelectionStart <= 7) Then ' last index
                selection = 2 ^ value.SelectionStart
            End If
            For index As Integer = value.SelectionStart To Math.Min(value.SelectionStart + value.SelectionLength - 1, 7) ' last index
                selection = selection Or 2 ^ index
            Next
            ' The branches run from most to least specific, because 24 also matches the single-bit
            ' tests below it.
            If ((selection And 24) = 24) Then
                value.SpinIncrement.Minutes = 15
                value.SpinIncrement.Hours = 0
            ElseIf ((selection And 8) > 0) Then
                value.SpinIncrement.Minutes = 10
                value.SpinIncrement.Hours = 0
            ElseIf ((selection And 16) > 0) OrElse ((selection And 32) > 0) Then
                value.SpinIncrement.Minutes = 1
                value.SpinIncrement.Hours = 0
            ElseIf ((selection And 3) = 3) Then
                value.SpinIncrement.Minutes = 0
                value.SpinIncrement.Hours = 1
            ElseIf ((selection And 1) > 0) Then
                ' Both branches give one-hour steps, whatever the format.
                If (Me.m_TimeOn24Hours) Then
                    value.SpinIncrement.Minutes = 0
                    value.SpinIncrement.Hours = 1
                Else
                    value.SpinIncrement.Minutes = 0
                    value.SpinIncrement.Hours = 1
                End If
            ElseIf ((selection And 2) > 0) Then
                value.SpinIncrement.Minutes = 0
                value.SpinIncrement.Hours = 1
            ElseIf ((selection And 128) > 0) OrElse ((selection And 64) > 0) Then
                If (Me.m_TimeOn24Hours) Then
                    value.SpinIncrement.Minutes = 1
                    value.SpinIncrement.Hours = 0
                Else
                    value.SpinIncrement.Minutes = 0
                    value.SpinIncrement.Hours = 12
                End If
            End If
        End If
    End Sub

#End Region

    Public Sub SetTimeFormat(ByVal isOn24Hours As Boolean)
        'needed for spin incremnt. BugZID 12708
        Me.m_TimeOn24Hours = isOn24Hours
        If (isOn24Hours = True) Then
            DateTimeEditorStartTime.MaskInput = "{LOC}hh:mm"
            DateTimeEditorEndTime.MaskInput = "{LOC}hh:mm"
        Else
            DateTimeEditorStartTime.MaskInput = "{LOC}hh:mm tt"
            DateTimeEditorEndTime.MaskInput = "{LOC}hh:mm tt"
        End If
        DateTimeEditorStartTime.FormatString = ""
        DateTimeEditorEndTime.FormatString = ""
    End Sub

End Class
