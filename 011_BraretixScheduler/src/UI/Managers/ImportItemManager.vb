' Runs a modal dialog that lets the user pick another schedule or calendar from a combo box as the
' item to copy from. The constructor assigns Application, and that setter goes through
' OnPropertyChanging. When that raises PropertyChanged for "Application", the manager's own
' handler calls Initialization. Initialization creates the ImportItem form, caches its combo box,
' wires the event handlers and hands the manager to the form. A caller then fills the list with
' FillItems, opens the dialog with Show and reads DialogResult afterwards. Dispose unhooks the
' same handlers and disposes the form.
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Tool
Imports NLog
Imports Braretix.Scheduler.Utils

Namespace UI.Managers

    Public Class ImportItemManager
        Implements IDisposable

#Region "Declarations"

        #Region "Events"

            ''' <summary>
            ''' Raised by OnPropertyChanging once RunTime accepts a change. The manager handles this
            ''' event itself, and that is how setting Application leads to Initialization.
            ''' </summary>
            Event PropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)

        #End Region

        #Region "Fields"

            Private _Logger As Logger
            Private m_Application As SchedulerApplication
            Private m_Disposed As Boolean
            Private m_Manual As Boolean
            Private m_Form As ImportItem
            ''' <summary>
            ''' The form's combo box, cached by Initialization. FillItems fills it and
            ''' IsCurrentDataValid reads its selection.
            ''' </summary>
            Private m_ComboBoxItems As ComboBox

        #End Region

        #Region "Properties"

            Protected Property Logger() As Logger
                Get
                    Return _Logger
                End Get
                Set(ByVal value As Logger)
                    _Logger = value
                End Set
            End Property

            ''' <summary>
            ''' The setter never writes m_Application itself. It passes the old value, the new value
            ''' and the name "Application" to OnPropertyChanging, and ApplicationPropertyChanged
            ''' matches that name to run Initialization.
            ''' </summary>
            Public Property Application() As SchedulerApplication
                Get
                    Return m_Application
                End Get
                Protected Set(ByVal value As SchedulerApplication)
                    OnPropertyChanging(m_Application, value, "Application")
                End Set
            End Property

            Public Property Form As ImportItem
                Get
                    Return m_Form
                End Get
                Set(ByVal value As ImportItem)
                    OnPropertyChanging(m_Form, value, "Form")
                End Set
            End Property

            Public Property Manual() As Boolean
                Get
                    Return m_Manual
                End Get
                Protected Set(ByVal value As Boolean)
                    OnPropertyChanging(m_Manual, value, "Manual")
                End Set
            End Property


            Public Property Disposed() As Boolean
                Get
                    Return m_Disposed
                End Get
                Protected Set(ByVal value As Boolean)
                    OnPropertyChanging(m_Disposed, value, "Disposed")
                End Set
            End Property

            ''' <summary>
            ''' Reads through to the form, so it only works after Initialization has created the
            ''' form, and it only holds a result after Show has returned.
            ''' </summary>
            Public ReadOnly Property DialogResult() As DialogResult
                Get
                    Return Form.DialogResult
                End Get
            End Property

            Public Property ComboBoxItems() As ComboBox
                Get
                    Return m_ComboBoxItems
                End Get
                Set(ByVal value As ComboBox)
                    m_ComboBoxItems = value
                End Set
            End Property

        #End Region

        #Region "Constructors"

            ''' <summary>
            ''' Assigning Application here is what starts Initialization. The form and handlers
            ''' therefore exist after construction only if OnPropertyChanging reports the change.
            ''' </summary>
            Public Sub New(ByVal owner As SchedulerApplication)
                Logger = LogManager.GetLogger(LoggerNameProvider.UI)
                Application = owner
            End Sub

        #End Region

#End Region

#Region "Methods"

        #Region "Initialization"

            ''' <summary>
            ''' The combo box must be captured before AddHandlers runs, because AddHandlers
            ''' subscribes to m_ComboBoxItems as well as to m_Application and the form's buttons.
            ''' </summary>
            Private Sub Initialization()
                Form = New Braretix.Scheduler.ImportItem()
                ComboBoxItems = Form.ComboBoxItems
                AddHandlers()
                Form.Manager = Me
            End Sub

        #End Region

        #Region "Handlers"

        ''' <summary>
        ''' Each subscription here has a matching RemoveHandler in RemoveHandlers. Adding one
        ''' without the other would leave the control or the application holding a reference to this
        ''' manager after Dispose.
        ''' </summary>
        Private Sub AddHandlers()

            AddHandler m_ComboBoxItems.SelectedIndexChanged, AddressOf ComboBoxItemsSelectedIndexChanged

            AddHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
            AddHandler Form.ButtonOK.Click, AddressOf OK_Click
            AddHandler Form.ButtonCancel.Click, AddressOf Cancel_Click

        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler m_ComboBoxItems.SelectedIndexChanged, AddressOf ComboBoxItemsSelectedIndexChanged

            RemoveHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
            RemoveHandler Form.ButtonOK.Click, AddressOf OK_Click
            RemoveHandler Form.ButtonCancel.Click, AddressOf Cancel_Click

        End Sub

        #End Region

        #Region "Property Handlers"

            ''' <summary>
            ''' Leaves the decision to RunTime.OnPropertyChanging. Only when that returns True is
            ''' PropertyChanged raised, with the new value passed before the old one, and True
            ''' returned.
            ''' </summary>
            Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
                If RunTime.OnPropertyChanging(Of ImportItemManager)(Me, reference, value, name) Then
                    RaiseEvent PropertyChanged(Me, New Model.Events.PropertyChangedArgs(Me, value, reference, name))
                    Return True
                End If
                Return False
            End Function

        #End Region

        #Region "User Controls"

            #Region "General"

                ''' <summary>
                ''' Bound through Handles Me.PropertyChanged and, after AddHandlers, also to the
                ''' application's PropertyChanged. Only the property name "Application" is acted on,
                ''' and it runs Initialization.
                ''' </summary>
                Private Sub ApplicationPropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs) Handles Me.PropertyChanged
                    Select Case e.PropertyName
                        Case "Application"
                            Initialization()
                    End Select
                End Sub

            #End Region

            #Region "IDisposable"

            ''' <summary>
            ''' Handlers are removed and the form disposed only on the first call with disposing
            ''' True. Disposed is set on every call, itself through OnPropertyChanging.
            ''' </summary>
            Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
                    If Not Disposed AndAlso disposing Then
                        RemoveHandlers()
                        Form.Dispose()
                    End If
                    Disposed = True
                End Sub

                Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
                    Dispose(True)
                    GC.SuppressFinalize(Me)
                End Sub

            #End Region

            #Region "Rename Form"

            Private Sub ComboBoxItemsSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

            End Sub

            ''' <summary>
            ''' ShowDialog blocks until OK_Click or Cancel_Click closes the form.
            ''' </summary>
            Public Sub Show()
                Form.ShowDialog()
            End Sub

            ''' <summary>
            ''' With nothing selected the click does nothing and the dialog stays open.
            ''' </summary>
            Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs)
                If IsCurrentDataValid() Then
                    Form.DialogResult = DialogResult.OK
                    Form.Close()
                End If
            End Sub

            Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs)
                Form.Close()
            End Sub

            Private Function IsCurrentDataValid() As Boolean
                Return ComboBoxItems.SelectedItem IsNot Nothing
            End Function

            ''' <summary>
            ''' Copies into the dialog's combo box each entry of value whose Type matches the kind
            ''' of currentItem and whose Key differs from its Index, so the item is never offered as
            ''' its own source. Anything that is not a Schedule is cast as a Calendar. Example:
            ''' schedule entries with keys 0, 1 and 2 and a current schedule of Index 1 leave keys 0
            ''' and 2, the label reads "Schedules" and key 0 is selected.
            ''' </summary>
            Public Overridable Sub FillItems(ByVal value As ComboBox, ByVal currentItem As Object)
                Dim valueType As Enums.ControlType = IIf(TypeOf currentItem Is Schedule, Enums.ControlType.ScheduleType, Enums.ControlType.CalendarType)
                Dim index As Integer
                If valueType = Enums.ControlType.CalendarType Then
                    index = (CType(currentItem, Calendar)).Index
                    Form.Text = "Copy From Calendar"
                Else
                    index = CType(currentItem, Schedule).Index
                    Form.Text = "Copy From Schedule"
                End If
                ComboBoxItems.Items.Clear()
                For Each i As Items.ComboBoxItem In value.Items
                    If i.Type = valueType AndAlso index <> i.Key Then ComboBoxItems.Items.Add(i)
                Next
                ' The plural "s" is added only when there is more than one entry; zero or one
                ' entry gives the singular label.
                Form.LabelValueType.Text = String.Format("{0}{1}", IIf(valueType = Enums.ControlType.ScheduleType, "Schedule", "Calendar"), IIf(ComboBoxItems.Items.Count > 1, "s", ""))
                ' With an empty list nothing gets selected, so OK_Click keeps the dialog open.
                If ComboBoxItems.Items.Count > 0 Then ComboBoxItems.SelectedItem = ComboBoxItems.Items(0)
            End Sub

            #End Region

        #End Region

#End Region

    End Class

End Namespace
