' Keeps a schedule's effective period and two day/month/year linkers in step, one linker for the
' start date and one for the end date. When the application selects a Schedule, the Schedule
' setter raises PropertyChanged, and the class's own handler calls LoadData to copy the period's
' dates into the linkers. Edits made later in the linkers come back through their PropertyChanged
' events and are written into the period's StartDate or EndDate by reflection. The shared Manual
' flag separates the two directions: while it is True, linker events are ignored, so dates loaded
' into the linkers are not echoed back into the schedule.
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.Model
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Events
Imports Braretix.Scheduler.Utils

Namespace UI.Managers
Public Class ScheduleEffectivePeriodManager
    Implements IDisposable, IControlManager

    ''' <summary>
    ''' Named logger, resolved once per instance from LoggerNameProvider.UI.
    ''' </summary>
    Protected Property Logger As NLog.Logger = NLog.LogManager.GetLogger(LoggerNameProvider.UI)

    Private m_Disposed As Boolean = False
    Private m_Manual As Boolean = False
    Private m_Focused As Boolean
    Private m_DataInPage As DataInPage

    Public Property DataInPage As DataInPage Implements IControlManager.DataInPage
        Get
            Return Me.m_DataInPage
        End Get
        Set(ByVal value As DataInPage)
            Me.m_DataInPage = value
        End Set
    End Property

    ''' <summary>
    ''' Each setter below writes no field itself; it passes the backing field, the new value and the
    ''' property name to OnPropertyChanging, which leaves the change to
    ''' Tool.RunTime.OnPropertyChanging and raises PropertyChanged when that reports True.
    ''' </summary>
    Public Property Focused As Boolean Implements IControlManager.Focused
        Get
            Return Me.m_Focused
        End Get
        Set(ByVal value As Boolean)
            Me.OnPropertyChanging(Me.m_Focused, value, NameOf(Me.Focused))
        End Set
    End Property

    Public Property Application As SchedulerApplication
        Get
            Return Me.m_Application
        End Get
        Protected Set(ByVal value As SchedulerApplication)
            Me.OnPropertyChanging(Me.m_Application, value, NameOf(Me.Application))
        End Set
    End Property
    Private m_Application As SchedulerApplication

    Public Property Disposed As Boolean
        Get
            Return Me.m_Disposed
        End Get
        Set(ByVal value As Boolean)
            Me.OnPropertyChanging(Me.m_Disposed, value, NameOf(Me.Disposed))
        End Set
    End Property

    Public Property Manual As Boolean
        Get
            Return Me.m_Manual
        End Get
        Set(ByVal value As Boolean)
            Me.OnPropertyChanging(Me.m_Manual, value, NameOf(Me.Manual))
        End Set
    End Property

    Public Property Schedule As Schedule
        Get
            Return Me.m_Schedule
        End Get
        Set(ByVal value As Schedule)
            Me.OnPropertyChanging(Me.m_Schedule, value, NameOf(Me.Schedule))
        End Set
    End Property
    Private m_Schedule As Schedule = Nothing
    Public Property DateTimeDateRangeStart As DayGraphicLinker
        Get
            Return Me.m_DateTimeDateRangeStart
        End Get
        Set(ByVal value As DayGraphicLinker)
            Me.OnPropertyChanging(Me.m_DateTimeDateRangeStart, value, NameOf(Me.DateTimeDateRangeStart))
        End Set
    End Property
    Private m_DateTimeDateRangeStart As DayGraphicLinker
    Public Property DateTimeDateRangeEnd As DayGraphicLinker
        Get
            Return Me.m_DateTimeDateRangeEnd
        End Get
        Set(ByVal value As DayGraphicLinker)
            Me.OnPropertyChanging(Me.m_DateTimeDateRangeEnd, value, NameOf(Me.DateTimeDateRangeEnd))
        End Set
    End Property
    Private m_DateTimeDateRangeEnd As DayGraphicLinker

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)


    ''' <summary>
    ''' Manual is True for the whole of construction, so any linker event raised during setup is
    ''' ignored. The application and both linkers must be assigned before AddHandlers, because
    ''' AddHandlers subscribes through the backing fields.
    ''' </summary>
    Public Sub New(ByVal owner As SchedulerApplication, ByVal dateRangeStart As DayGraphicLinker, ByVal dateRangeEnd As DayGraphicLinker)
        Me.Manual = True
        Me.Application = owner
        Me.DateTimeDateRangeStart = dateRangeStart
        Me.DateTimeDateRangeEnd = dateRangeEnd
        Me.InitializeLinkers()
        Me.AddHandlers()
        Me.Manual = False
    End Sub

    ''' <summary>
    ''' Subscribes to each linker's edits and to application changes; RemoveHandlers detaches the
    ''' same three delegates, so the two methods must stay paired.
    ''' </summary>
    Private Sub AddHandlers()

        AddHandler Me.m_DateTimeDateRangeStart.PropertyChanged, AddressOf Me.DateDayGraphicLinkerStartPropertyChanged
        AddHandler Me.m_DateTimeDateRangeEnd.PropertyChanged, AddressOf Me.DateDayGraphicLinkerEndPropertyChanged


        AddHandler Me.m_Application.PropertyChanged, AddressOf Me.ApplicationPropertyChanged

    End Sub

    Private Sub RemoveHandlers()

        RemoveHandler Me.m_DateTimeDateRangeStart.PropertyChanged, AddressOf Me.DateDayGraphicLinkerStartPropertyChanged
        RemoveHandler Me.m_DateTimeDateRangeEnd.PropertyChanged, AddressOf Me.DateDayGraphicLinkerEndPropertyChanged

        RemoveHandler Me.m_Application.PropertyChanged, AddressOf Me.ApplicationPropertyChanged
    End Sub

    ''' <summary>
    ''' Selects the first EnumEditorItem whose Index equals defaultValue. If nothing matches, the
    ''' current selection stays as it is. Every item in the combo must be an EnumEditorItem, or the
    ''' loop cast fails.
    ''' </summary>
    Private Sub SetDefaultItemByNumericValue(ByVal combo As System.Windows.Forms.ComboBox, ByVal defaultValue As Integer)
        For Each item As EnumEditorItem In combo.Items
            If item.Index.Equals(defaultValue) Then
                combo.SelectedItem = item
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same search as above, but matched on the item's Name with a case-sensitive String.Equals.
    ''' </summary>
    Private Sub SetDefaultItemByName(ByVal combo As System.Windows.Forms.ComboBox, ByVal defaultValue As String)
        For Each item As EnumEditorItem In combo.Items
            If item.Name.Equals(defaultValue) Then
                combo.SelectedItem = item
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the schedule's effective period into both linkers while Manual is True, so the linker
    ''' handlers do not write the values back. Each date part goes through the matching DateInfo
    ''' conversion. For example, a StartDate whose Day is 15 reaches DateTimeDateRangeStart.Day as
    ''' DateInfo.ToDayEnum(15).
    ''' </summary>
    Private Sub LoadData()
        Me.Manual = True
        If Schedule IsNot Nothing Then
            Me.DateTimeDateRangeStart.Day = DateInfo.ToDayEnum(Me.Schedule.EffectivePeriod.StartDate.Day)
            Me.DateTimeDateRangeStart.Month = DateInfo.ToMonthEnum(Me.Schedule.EffectivePeriod.StartDate.Month)
            Me.DateTimeDateRangeStart.Year = DateInfo.ToYearEnum(Me.Schedule.EffectivePeriod.StartDate.Year)

            Me.DateTimeDateRangeEnd.Day = DateInfo.ToDayEnum(Me.Schedule.EffectivePeriod.EndDate.Day)
            Me.DateTimeDateRangeEnd.Month = DateInfo.ToMonthEnum(Me.Schedule.EffectivePeriod.EndDate.Month)
            Me.DateTimeDateRangeEnd.Year = DateInfo.ToYearEnum(Me.Schedule.EffectivePeriod.EndDate.Year)
            Me.Manual = False
        End If
    End Sub

    ''' <summary>
    ''' Handlers are detached before the linkers are disposed, so a disposed linker cannot call back
    ''' into this manager. Disposed is set True even when disposing is False, and a second call then
    ''' skips all cleanup.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.Disposed Then
            If disposing Then
                'free other state (managed objects).
                Me.RemoveHandlers()
                Tool.RunTime.Dispose(Me.DateTimeDateRangeEnd)
                Tool.RunTime.Dispose(Me.DateTimeDateRangeStart)
            End If
        End If
        Me.Disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub InitializeLinkers()

    End Sub

    ''' <summary>
    ''' These IControlManager members return fixed answers: no control is claimed, no error is
    ''' reported and no items count as selected.
    ''' </summary>
    Public Function IsControlOwner(ctrl As Control) As Boolean Implements IControlManager.IsControlOwner
        Return False
    End Function

    Public Function GetItemsStatus() As ItemStats Implements IControlManager.GetItemsStatus
        Return ItemStats.NoError
    End Function

    ''' <summary>
    ''' Only a Schedule value replaces the current schedule on "SelectedDataObject"; any other
    ''' selected object leaves the previous schedule in place. Changes to the agent key, ModifyEnum,
    ''' Type or ControlType reload the linkers from the current schedule.
    ''' </summary>
    Private Sub ApplicationPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs)
        Select Case e.PropertyName
            Case "SelectedDataObject"
                If TypeOf e.NewPropertyValue Is Schedule Then
                    Me.Schedule = e.NewPropertyValue
                End If

            Case "EventAgentKey",
                 NameOf(SchedulerApplication.ModifyEnum)
                Me.UpdateDefaultValue()


            Case "Type"
                Me.UpdateDefaultValue()

            Case NameOf(SchedulerApplication.ControlType)
                Me.UpdateDefaultValue()

        End Select
    End Sub

    Private Sub DateDayGraphicLinkerStartPropertyChanged(sender As Object, e As PropertyChangedArgs)

        If Schedule IsNot Nothing AndAlso Not Manual Then

            Select Case e.PropertyName
                Case NameOf(DayGraphicLinker.Day), NameOf(DayGraphicLinker.Month), NameOf(DayGraphicLinker.Year)
                    ' The linker's property name is reused as the DateInfo property name through
                    ' reflection. DayGraphicLinker and DateInfo must therefore keep identical Day,
                    ' Month and Year names; the linker's menu value is passed as the Integer that
                    ' DateInfo holds (an enum argument fails with MissingMethodException).
                    GetType(DateInfo).InvokeMember(e.PropertyName,
                                                   Reflection.BindingFlags.SetProperty Or
                                                   Reflection.BindingFlags.Public Or
                                                   Reflection.BindingFlags.Instance,
                                                   Nothing,
                                                   Schedule.EffectivePeriod.StartDate,
                                                   New Object() {CInt(e.NewPropertyValue)})

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the start handler, but writes into EffectivePeriod.EndDate. The same naming rule
    ''' between DayGraphicLinker and DateInfo applies here.
    ''' </summary>
    Private Sub DateDayGraphicLinkerEndPropertyChanged(sender As Object, e As PropertyChangedArgs)
        If Schedule IsNot Nothing AndAlso Not Manual Then

            Select Case e.PropertyName
                Case NameOf(DayGraphicLinker.Day), NameOf(DayGraphicLinker.Month), NameOf(DayGraphicLinker.Year)
                    GetType(DateInfo).InvokeMember(e.PropertyName,
                                                   Reflection.BindingFlags.SetProperty Or
                                                   Reflection.BindingFlags.Public Or
                                                   Reflection.BindingFlags.Instance,
                                                   Nothing,
                                                   Schedule.EffectivePeriod.EndDate,
                                                   New Object() {CInt(e.NewPropertyValue)})

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when Tool.RunTime.OnPropertyChanging accepts the change. Only then is
    ''' PropertyChanged raised, with the new value passed before the old one.
    ''' </summary>
    Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
        If Tool.RunTime.OnPropertyChanging(Of ScheduleEffectivePeriodManager)(Me, reference, value, name) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reacts to this instance's own PropertyChanged. A new Schedule reloads the linkers. Changes
    ''' to Manual, Focused, Disposed or the linkers fall through with no action.
    ''' </summary>
    Private Sub SchedulePropertiesManager_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedArgs) Handles Me.PropertyChanged


        Select Case e.PropertyName
            Case NameOf(Application)

            Case NameOf(Schedule)
                Me.LoadData()
        End Select
    End Sub

    Public Function SelectedItemsCount() As Integer Implements IControlManager.SelectedItemsCount
        Return 0
    End Function

    Private Sub UpdateDefaultValue()
        Me.LoadData()
    End Sub
End Class
End Namespace
