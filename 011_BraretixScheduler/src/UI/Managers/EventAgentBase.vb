Namespace UI.Managers
Public MustInherit Class EventAgentBase
    Inherits Managers.EventAgent

#Region "Properties"

    Protected WithEvents m_DayView As Infragistics.Win.UltraWinSchedule.UltraDayView
    Public Overrides Property Editor As Infragistics.Win.EmbeddableEditorBase
        Get
            Return m_Editor
        End Get
        Set(value As Infragistics.Win.EmbeddableEditorBase)
            ' The old editor's handlers are detached only when a different editor replaces it, so
            ' it stops raising events into this agent.
            If m_Editor IsNot Nothing AndAlso Not m_Editor.Equals(value) Then
                RermoveAppointmentEditorHandlers(m_Editor)
            End If

            m_Editor = value
            AddAppointmentEditorHandlers(Editor)
        End Set
    End Property

#End Region

#Region "Variables"

    Private WithEvents TimerWarning As New Timer
    Private TimerWarningCount As Integer

#End Region

    ''' <summary>
    ''' Appel du constructeur de la class parent
    ''' </summary>
    ''' <param name="owner">Proprietaire du controle</param>
    ''' <param name="key">Touche de selection</param>
    ''' <param name="value">Controle lier</param>
    Public Sub New(owner As EventManager, ByVal key As String, ByVal value As Infragistics.Win.UltraWinSchedule.UltraDayView)

        'initialisation de pile d'evenements
        MyBase.New(owner, key, value)

        'initialisation du timer d'avertissement
        TimerWarning = Tool.RunTime.GetNewTimer(Me.EventManager.Application.MainControl.ComponentsContainer, 60)
    End Sub

    Public Overrides Sub AddHandlers()
        ' Nothing is attached while m_HandlerConut is above zero. The day view handlers are added
        ' only on a call that passes this guard.
        If m_HandlerConut > 0 Then Exit Sub

        MyBase.AddHandlers()

        If m_DayView IsNot Nothing Then
            AddHandler m_DayView.AfterAppointmentEdited, AddressOf DayView_AfterAppointmentEdited
            AddHandler m_DayView.BeforeAppointmentsDeleted, AddressOf DayView_BeforeAppointmentsDeleted
        End If

    End Sub

    Public Overrides Sub RemoveHandlers()
        ' Symmetric to AddHandlers: nothing is detached once the counter is zero.
        If m_HandlerConut <= 0 Then Exit Sub

        MyBase.RemoveHandlers()

        If m_DayView IsNot Nothing Then
            RemoveHandler m_DayView.AfterAppointmentEdited, AddressOf DayView_AfterAppointmentEdited
            RemoveHandler m_DayView.BeforeAppointmentsDeleted, AddressOf DayView_BeforeAppointmentsDeleted
        End If

    End Sub

    Private Sub DayView_AfterAppointmentEdited(sender As Object, e As Infragistics.Win.UltraWinSchedule.AppointmentEventArgs)
        ' Editing is switched off before validation runs on the edited appointment.
        Me.EventManager.EditAllowed = False
        ValidateValueProperty(e.Appointment)
    End Sub

    Private Sub DayView_BeforeAppointmentsDeleted(sender As Object, e As Infragistics.Win.UltraWinSchedule.BeforeAppointmentsDeletedEventArgs)
        e.DisplayPromptMsg = MyBase.DisplayPromptMsgEnabled
    End Sub



#Region "MyMethods"

    Protected Overrides Sub CreateAppointmentAndEnterEditMode()
        ' n'utiliser pas l'activation d'entree en mode d'edition de la methode de baseclass de l'application
        ' car <see cref="Editor.Edit"/> ne marche pas avec la correction des problemes

        ' verify what verify that is selected range is valide and not error
        ' verify what verify that selectd time range haven't a full day in ranges
        If Not IsSelectedTimeRangeValid() OrElse
                IsAllDayEvent(DayView.SelectedTimeSlotRange.StartDateTime, DayView.SelectedTimeSlotRange.EndDateTime) Then
            ' An invalid range aborts creation and clears the buffer so no digits carry over.
            TextFromKeyBoard = String.Empty
            Return
        End If

        ' preparer les parametres d'erreurs dans le rendezvous et d'affichage
        Dim stat = Model.Enums.ItemStats.NoError
        ' verify what check what the limit of number allows of appointments per day
        If Not Me.EventManager.IsNumberOfItemsInRange(DayView.SelectedTimeSlotRange.StartDateTime.DayOfWeek) Then
            ' Exceeding the daily limit does not block creation; the appointment is only marked
            ' NotInLimitRange.
            stat = Model.Enums.ItemStats.NotInLimitRange
        End If


        Dim newAppointment = AddAppoinment(DayView.SelectedTimeSlotRange.StartDateTime, DayView.SelectedTimeSlotRange.EndDateTime.AddMinutes(1))
        ' A new event starts out showing the default value.
        newAppointment.Subject = Tool.Convert.ToDisplayString(DefaultValue)

        'assigner le stat du rendezvous
        newAppointment.Stat = stat
        DayView.CalendarInfo.Appointments.Add(newAppointment)

        ' verifier que est ajoute
        DayView.CalendarInfo.SelectedAppointments.Clear()
        ' Selection is cleared first. If the collection did not keep the appointment, nothing
        ' stays selected and no edit starts.
        If DayView.CalendarInfo.Appointments.Contains(newAppointment) Then
            DayView.CalendarInfo.SelectedAppointments.Add(newAppointment)
            EditorEnterEditModeOn(newAppointment)
        End If
    End Sub

    Private Sub ConstraintWarningOn()
        ' Each activation restarts the tick count from zero.
        TimerWarningCount = 0
        TimerWarning.Enabled = True
    End Sub

    Private Function IsAllDayEvent(startDate As Date, endDate As Date) As Boolean
        Return False
    End Function

#End Region

#Region "Methods"

    Protected Overrides Sub DisposesEverything()
        CalendarInfo = Nothing
        CalendarLook = Nothing
        DayView = Nothing
        TextBox = Nothing
        ' Assigning through Editor runs the setter, which detaches the disposed editor's handlers.
        Editor = Tool.RunTime.Dispose(m_Editor)
        TimerEditorEnterEditMode = Tool.RunTime.Dispose(TimerEditorEnterEditMode)
    End Sub

    Protected Overrides Sub EnableManager()
        ' References are set before ResetLink, which relies on DayView.
        DayView = Me.EventManager.DayView
        CalendarInfo = Me.EventManager.DayView.CalendarInfo
        CalendarLook = Me.EventManager.DayView.CalendarLook

        ResetLink(True)
    End Sub

    Protected Overrides Sub DisableManager()
        ' Unlinking comes first while DayView is still set, so the editor and handlers are
        ' detached from it.
        ResetLink(False)
        CalendarInfo = Nothing
        CalendarLook = Nothing

        If Not DayView Is Nothing Then
            DayView.AppointmentEditor = Nothing
            DayView.CreationFilter = Nothing
            DayView = Nothing
        End If
    End Sub

#End Region

#Region "Timer Handlers"

    Private Sub TimerWarning_Tick(sender As Object, e As EventArgs) Handles TimerWarning.Tick
        If TimerWarning.Enabled Then
            ' Counts modulo 7: ticks 1 to 6 stay silent, and the seventh wraps to 0, stops the
            ' timer and shows the message once.
            TimerWarningCount = (TimerWarningCount + 1) Mod 7

            If TimerWarningCount = 0 Then
                TimerWarning.Enabled = False
                Me.EventManager.ShowConstraintMessage()
            End If
        End If
    End Sub

#End Region

End Class
End Namespace
