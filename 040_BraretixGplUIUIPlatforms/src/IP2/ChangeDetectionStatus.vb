Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP2.ChangeDetection
Imports Infragistics.Win.UltraWinStatusBar

Namespace IP2

    ''' <summary>
    ''' Status bar control telling whether the project differs from the IP2 device, as found by the
    ''' project's change detection manager. It sits in the status panel given through Panel.
    ''' </summary>
    Public Class ChangeDetectionStatus
        Inherits Label

        Private m_ChangeDetectionManager As IP2ChangeDetectionManager
        Private m_Panel As UltraStatusPanel

        Public Sub New()
            ' Sized by its status panel, which takes the width its text needs.
            Me.AutoSize = False
            Me.BackColor = Color.Transparent
            UpdateStatus()
        End Sub

        Public Property Application As GplApplication

        ''' <summary>
        ''' The manager whose detection state is shown; the text follows its changes.
        ''' </summary>
        Public Property ChangeDetectionManager As IP2ChangeDetectionManager
            Get
                Return m_ChangeDetectionManager
            End Get
            Set(value As IP2ChangeDetectionManager)
                If m_ChangeDetectionManager IsNot Nothing Then
                    RemoveHandler m_ChangeDetectionManager.PropertyChanged, AddressOf OnManagerPropertyChanged
                End If
                m_ChangeDetectionManager = value
                If m_ChangeDetectionManager IsNot Nothing Then
                    AddHandler m_ChangeDetectionManager.PropertyChanged, AddressOf OnManagerPropertyChanged
                End If
                UpdateStatus()
            End Set
        End Property

        ''' <summary>
        ''' The status panel that hosts this control; Nothing takes it out of its panel.
        ''' </summary>
        Public Property Panel As UltraStatusPanel
            Get
                Return m_Panel
            End Get
            Set(value As UltraStatusPanel)
                If m_Panel IsNot Nothing AndAlso m_Panel.Control Is Me Then
                    m_Panel.Control = Nothing
                End If
                m_Panel = value
                If m_Panel IsNot Nothing Then
                    m_Panel.Style = PanelStyle.ControlContainer
                    m_Panel.Control = Me
                    m_Panel.Width = Me.PreferredWidth
                End If
            End Set
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                ChangeDetectionManager = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub OnManagerPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            ' The manager works on a background thread.
            If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
                Me.BeginInvoke(New Action(AddressOf UpdateStatus))
            Else
                UpdateStatus()
            End If
        End Sub

        Private Sub UpdateStatus()
            If m_ChangeDetectionManager Is Nothing Then
                Me.Text = String.Empty
                Return
            End If
            Select Case m_ChangeDetectionManager.DetectionState
                Case ChangeDetectionState.Working
                    Me.Text = "Checking the device for changes..."
                Case ChangeDetectionState.Done
                    Dim changes As Integer = Enumerable.Count(Of ChangeDetectionResult)(m_ChangeDetectionManager.DetectionResults, Function(result) result.Change IsNot Nothing)
                    Me.Text = If(changes = 0, "No change between the project and the device", $"{changes} change(s) between the project and the device")
                Case Else
                    Me.Text = "Device changes not checked"
            End Select
            If m_Panel IsNot Nothing Then m_Panel.Width = Me.PreferredWidth
        End Sub

    End Class

End Namespace
