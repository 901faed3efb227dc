' Runs a modal dialog that lists the other schedules or calendars an item can be copied to, each
' with a checkbox. Setting Application raises this object's PropertyChanged, and
' ApplicationPropertyChanged handles that event by building the form, taking its ListView and
' wiring the button and list handlers. FillItems must then be called to fill the list before Show,
' which blocks until the form closes. The caller reads DialogResult afterwards, and Dispose
' detaches every handler that AddHandlers attached before it disposes the form.
#Region "Imports"

Imports System.ComponentModel
Imports Braretix.Scheduler.Model.App.Object
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Model.Enums
Imports Braretix.Scheduler.Model.Events
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Forms
Imports Braretix.Scheduler.UI.Items
#End Region


Namespace UI.Managers
    Public Class ExportItemManager
        Implements IDisposable

#Region "Properties"

        Protected Property Logger As NLog.Logger
        Private m_Application As SchedulerApplication

        Private m_Disposed As Boolean
        Private m_Manual As Boolean

        Private m_Form As ExportItem

        Private m_ListView As ListView

        Public Event PropertyChanged(sender As Object, e As PropertyChangedArgs)

        Public Overloads Property Application As SchedulerApplication
            Get
                Return Me.m_Application
            End Get
            Protected Set(value As SchedulerApplication)
                ' The constructor relies on this setter: OnPropertyChanging raises PropertyChanged
                ' named "Application", and ApplicationPropertyChanged answers it by running
                ' Initialization.
                OnPropertyChanging(Me.m_Application, value, NameOf(Application))
            End Set
        End Property

        Public Property Form As ExportItem
            Get
                Return Me.m_Form
            End Get
            Set(value As ExportItem)
                OnPropertyChanging(Me.m_Form, value, NameOf(Form))
            End Set
        End Property

        Public Overloads Property Manual As Boolean
            Get
                Return Me.m_Manual
            End Get
            Protected Set(value As Boolean)
                OnPropertyChanging(Me.m_Manual, value, NameOf(Manual))
            End Set
        End Property

        Public Overloads Property Disposed As Boolean
            Get
                Return Me.m_Disposed
            End Get
            Protected Set(value As Boolean)
                OnPropertyChanging(Me.m_Disposed, value, NameOf(Disposed))
            End Set
        End Property

        ''' <summary>
        ''' Reads straight through to the form, so it is only meaningful after Initialization has
        ''' created it and Show has returned; it becomes OK only by way of OK_Click.
        ''' </summary>
        Public ReadOnly Property DialogResult As DialogResult
            Get
                Return Me.Form.DialogResult
            End Get
        End Property

        Public Property ListView As ListView
            Get
                Return Me.m_ListView
            End Get
            Set(value As ListView)
                Me.m_ListView = value
            End Set
        End Property

#End Region


#Region "Constructors"

        Public Sub New(owner As SchedulerApplication)
            Me.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.UI)
            Me.Application = owner
        End Sub

#End Region


#Region "Handlers and Events"

        ''' <summary>
        ''' The order matters: the form must exist before its ListView is taken, and both Form and
        ''' m_ListView must be set before AddHandlers subscribes to their events; the form is
        ''' pointed back at this manager last.
        ''' </summary>
        Private Sub Initialization()
            Me.Form = New ExportItem
            Me.ListView = Me.Form.ListView1
            AddHandlers()
            Me.Form.Manager = Me

        End Sub

        Private Sub AddHandlers()
            AddHandler Me.m_ListView.SelectedIndexChanged, AddressOf ComboBoxItemsSelectedIndexChanged
            AddHandler Me.m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
            AddHandler Me.Form.ButtonOK.Click, AddressOf OK_Click
            AddHandler Me.Form.ButtonCancel.Click, AddressOf Cancel_Click
        End Sub

        ''' <summary>
        ''' Mirrors AddHandlers one for one, so the form, list and application hold no delegates
        ''' into this object after Dispose.
        ''' </summary>
        Private Sub RemoveHandlers()

            RemoveHandler Me.m_ListView.SelectedIndexChanged, AddressOf ComboBoxItemsSelectedIndexChanged
            RemoveHandler Me.m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
            RemoveHandler Me.Form.ButtonOK.Click, AddressOf OK_Click
            RemoveHandler Me.Form.ButtonCancel.Click, AddressOf Cancel_Click

        End Sub

#End Region


#Region "Methods"

        ''' <summary>
        ''' Returns False and raises nothing when RunTime.OnPropertyChanging rejects the change;
        ''' otherwise raises PropertyChanged with the new value first and the previous value second.
        ''' </summary>
        Protected Overridable Function OnPropertyChanging(reference As Object, value As Object, name As String) As Boolean
            If Not RunTime.OnPropertyChanging(Me, reference, value, name) Then Return False
            RaiseEvent PropertyChanged(Me, New PropertyChangedArgs(Me, value, reference, name))
            Return True
        End Function

        ''' <summary>
        ''' Receives this object's own PropertyChanged through Handles, and the application's
        ''' through AddHandlers; whichever of them reports "Application" makes Initialization run
        ''' again and build a new form.
        ''' </summary>
        Private Sub ApplicationPropertyChanged(sender As Object, e As PropertyChangedArgs) Handles Me.PropertyChanged
            Select Case e.PropertyName
                Case NameOf(Application)
                    Initialization()

            End Select
        End Sub

        ''' <summary>
        ''' Handlers are detached and the form disposed only on the first explicit call, while
        ''' Disposed is set on every call.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            If Not Me.Disposed Then
                If disposing Then
                    RemoveHandlers()
                    Me.Form.Dispose()
                End If
            End If
            Me.Disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub ComboBoxItemsSelectedIndexChanged(sender As Object, e As EventArgs)


        End Sub

        ''' <summary>
        ''' Modal: control returns only once OK_Click or Cancel_Click closes the form, so
        ''' DialogResult can be read right after.
        ''' </summary>
        Public Sub Show()
            Me.Form.ShowDialog()
        End Sub

        ''' <summary>
        ''' When no target is checked, the dialog simply stays open and DialogResult stays
        ''' unchanged.
        ''' </summary>
        Private Sub OK_Click(sender As Object, e As EventArgs)
            If IsCurrentDataValid() Then
                Me.Form.DialogResult = DialogResult.OK
                Me.Form.Close()
            End If
        End Sub

        Private Sub Cancel_Click(sender As Object, e As EventArgs)

            Me.Form.Close()
        End Sub

        ''' <summary>
        ''' Passes as soon as one item is checked. For example, three unchecked items fail, while an
        ''' empty list passes, so OK can still close a dialog that has no targets.
        ''' </summary>
        Private Function IsCurrentDataValid() As Boolean
            For Each itm As ListViewItem In Me.ListView.Items
                If itm.Checked Then Return True
            Next


            Return Me.ListView.Items.Count = 0
        End Function

        ''' <summary>
        ''' Builds the target list from the entries of the given combo box. It keeps only entries of
        ''' the same kind as currentItem and drops the one whose Key equals currentItem's Index, so
        ''' an item is never offered as a copy target of itself.
        ''' </summary>
        Public Overridable Overloads Sub FillItems(value As ComboBox, currentItem As Object)

            ' Anything that is not a Schedule takes the calendar branch, so currentItem must be
            ' either a Schedule or a Calendar for the DirectCast below to succeed.
            Dim controlType As ControlType = CType(IIf(TypeOf currentItem Is Schedule, ControlType.ScheduleType, ControlType.CalendarType), ControlType)
            Dim index As Integer
            If controlType = ControlType.CalendarType Then
                index = DirectCast(currentItem, Calendar).Index
                ' Index is zero-based and the title is one-based: a Calendar with Index 2 gives
                ' "Copy Calendar 3 To".
                Me.Form.Text = String.Format("Copy Calendar {0} To", index + 1)
            Else
                index = DirectCast(currentItem, Schedule).Index
                Me.Form.Text = String.Format("Copy Schedule {0} To", index + 1)

            End If
            Me.ListView.Items.Clear()

            For Each dltyp As ComboBoxItem In value.Items

                If dltyp.Type <> controlType Then Continue For
                If index = dltyp.Key Then Continue For
                ' The ComboBoxItem is kept in the row's Tag so that the checked rows can be mapped
                ' back to their targets.
                Me.ListView.Items.Add(New ListViewItem(New String() {dltyp.ToString})).Tag = dltyp
            Next
        End Sub

#End Region

    End Class
End Namespace
