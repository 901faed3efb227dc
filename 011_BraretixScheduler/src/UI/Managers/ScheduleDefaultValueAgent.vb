' Links a ScheduleDefaultValue to the scheduler application. Construction stores the owner and the
' value, wraps the value's combo box in a ValueManager marked as a default-value control, and
' registers the agent with the schedule manager's default-value manager. The protected setters
' pass through OnPropertyChanging, so PropertyChanged is raised only when
' Tool.RunTime.OnPropertyChanging reports a change.
Imports System.Runtime.CompilerServices
Imports Braretix.Common
Imports Braretix.Scheduler.Drawing.UIItem
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.UI.Controls
Imports Braretix.Scheduler.Utils
Imports NLog

Namespace UI.Managers

    Public Class ScheduleDefaultValueAgent

        Protected Property Logger As Logger = LogManager.GetLogger(LoggerNameProvider.UI)
        Dim m_ScheduleDefaultValue As ScheduleDefaultValue
        Dim m_Application As SchedulerApplication
        Dim m_ValueManager As ValueManager
        Public Property ValueManager As ValueManager
            Get
                Return m_ValueManager
            End Get
            Set(value As ValueManager)
                m_ValueManager = value
            End Set
        End Property

        ''' <summary>
        ''' SchedulerApplication
        ''' </summary>
        Public Property Application As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(value As SchedulerApplication)
                ' The setter never assigns m_Application itself. The constructor reads Application
                ' right after setting it, so it relies on Tool.RunTime.OnPropertyChanging having
                ' stored the value.
                OnPropertyChanging(m_Application, value)
            End Set
        End Property

        ''' <summary>
        ''' ScheduleDefaultValue
        ''' </summary>
        Public Property ScheduleDefaultValue As ScheduleDefaultValue
            Get
                Return m_ScheduleDefaultValue
            End Get
            Protected Set(value As ScheduleDefaultValue)
                OnPropertyChanging(m_ScheduleDefaultValue, value)
            End Set
        End Property

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)
        ''' <summary>
        ''' The order of steps matters: ScheduleDefaultValue must be set before the ValueManager is
        ''' built from its ComboBoxValue. Registration comes last, so the manager receives a fully
        ''' built agent.
        ''' </summary>
        Public Sub New(ByVal owner As SchedulerApplication, ByVal value As ScheduleDefaultValue)
            Application = owner
            Me.ScheduleDefaultValue = value
            Me.ValueManager = New ValueManager(Application, Me.ScheduleDefaultValue.ComboBoxValue, True)
            Application.ScheduleManager.ScheduleDefaultValueManager.AddNewAgent(Me)
        End Sub

        ''' <summary>
        ''' Returns True and raises PropertyChanged only when Tool.RunTime.OnPropertyChanging
        ''' accepts the change. The event carries the new value before the old one, and the caller's
        ''' member name comes from CallerMemberName.
        ''' </summary>
        Protected Overridable Overloads Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, <CallerMemberName()> Optional ByVal name As String = Nothing) As Boolean
            If Tool.RunTime.OnPropertyChanging(Me, reference, value, name) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
                Return True
            End If

            Return False
        End Function

    End Class

End Namespace
