' Wraps a schedule or calendar as a combo box entry that keeps up with the model object's name.
' The constructor reads the index and name. When an application is given, it subscribes to
' PropertyChanged, so a rename updates Name and asks the application to refresh this entry.
' ToString shows the name with a 1-based number. GetObject uses the stored type and index to fetch
' the model object from the application's data manager.
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Managers
Imports Braretix.Scheduler.UI.Utils

Namespace UI.Items

    Public Class ComboBoxItem


        Private m_Key As Integer
        Private m_Type As ControlType
        Private m_Application As SchedulerApplication
        Private m_Tag As Object
        Private m_Name As String

        Property Name As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property
        Property Key As Integer
            Get
                Return m_Key
            End Get
            Protected Set(ByVal value As Integer)
                m_Key = value
            End Set
        End Property
        Property Type As ControlType
            Get
                Return m_Type
            End Get
            Protected Set(ByVal value As ControlType)
                m_Type = value
            End Set
        End Property

        Property Application As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(ByVal value As SchedulerApplication)
                m_Application = value
            End Set
        End Property

        Public Sub New(owner As SchedulerApplication, value As ISchedulerBinaryObject)

            Key = value.Index
            ' Any object that is not a Schedule is treated as a calendar and cast to Calendar
            ' below.
            Type = CInt(IIf(TypeOf value Is Schedule, ControlType.ScheduleType, ControlType.CalendarType))
            Me.Application = owner
            If Me.Type = ControlType.ScheduleType Then

                Name = CType(value, Schedule).Name

                ' Without an owner the item never subscribes, so its Name stays as it was at
                ' construction.
                If Me.Application IsNot Nothing Then

                    AddHandler CType(value, Schedule).PropertyChanged, AddressOf ObjectPropertyChanged

                End If
            Else
                Name = CType(value, Calendar).Name
                If Me.Application IsNot Nothing Then

                    AddHandler CType(value, Calendar).PropertyChanged, AddressOf ObjectPropertyChanged

                End If

            End If


        End Sub


        Private Sub ObjectPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)
            If Application IsNot Nothing Then
                Select Case e.PropertyName

                    Case "Name"
                        ' Refresh is requested only when the name really differs, so repeated
                        ' notifications carrying the same name cause no refresh.
                        If Me.Name <> e.NewPropertyValue Then
                            Me.Name = CType(e.NewPropertyValue, String)

                            Application.RefreshItem(Me)
                        End If

                End Select
            End If

        End Sub


        Public Overrides Function ToString() As String
            ' Key is zero-based, so a schedule named Main at index 0 shows as "Main (Schedule 1)".
            Return String.Format("{0} ({1} {2})", Me.Name, IIf(Me.Type = ControlType.ScheduleType, "Schedule", "Calendar"), Me.Key + 1)
        End Function

        Public Function GetObject() As Object

            If Application Is Nothing Then
                Return Nothing

            End If
            If Me.Type = ControlType.CalendarType Then
                ' Key indexes the data manager collection directly, so the object must still sit
                ' at the index it had when this item was created.
                Return (Application.PlatForm.DataManager.Calendars(Key))
            Else
                Return (Application.PlatForm.DataManager.Schedules(Key))
            End If


        End Function

    End Class


End Namespace
