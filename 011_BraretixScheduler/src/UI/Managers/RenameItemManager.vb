' Runs a modal dialog that renames the schedule or calendar currently selected in the platform's
' data manager. The constructor assigns Application through OnPropertyChanging, and the resulting
' "Application" PropertyChanged event makes the manager run Initialization. Initialization creates
' the RenameItem form, wires the handlers, prefills the text box with the selected object's name
' and hands the manager to the form. The OK button or the Return key runs ExecuteRename, which
' validates the text, writes it to the selected object and closes the form with OK. Cancel closes
' the form without renaming.
Imports Braretix.Scheduler.Model.Data
Imports Braretix.Scheduler.Tool
Imports Braretix.Scheduler.Utils
Imports NLog

Namespace UI.Managers

    Public Class RenameItemManager
        Implements IDisposable

#Region "Declarations"

        #Region "Events"

            ''' <summary>
            ''' Raised by OnPropertyChanging once RunTime accepts a change. The manager's own
            ''' handler uses it to start Initialization.
            ''' </summary>
            Event PropertyChanged(ByVal sender As Object, ByVal e As Model.Events.PropertyChangedArgs)

        #End Region

        #Region "Fields"

            Private _Logger As Logger
            Private m_Application As SchedulerApplication
            Private m_Disposed As Boolean
            Private m_Manual As Boolean
            Private m_Form As RenameItem
            ''' <summary>
            ''' The form's text box, cached by Initialization. It is the source for validation and
            ''' for the new name.
            ''' </summary>
            Private m_RenameTextBox As TextBox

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
            ''' The setter does not write m_Application directly. It passes the old value, the new
            ''' value and "Application" to OnPropertyChanging, and that name is what triggers
            ''' Initialization.
            ''' </summary>
            Public Property Application() As SchedulerApplication
                Get
                    Return m_Application
                End Get
                Protected Set(ByVal value As SchedulerApplication)
                    OnPropertyChanging(m_Application, value, "Application")
                End Set
            End Property

            Public Property Form As RenameItem
                Get
                    Return m_Form
                End Get
                Set(ByVal value As RenameItem)
                    OnPropertyChanging(m_Form, value, "Form")
                End Set
            End Property

            ''' <summary>
            ''' Goes True for the whole of Initialization and back to False at its end. Each change
            ''' goes through OnPropertyChanging and can therefore raise PropertyChanged.
            ''' </summary>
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
            ''' Reads through to the form, so it depends on Initialization having run. It carries OK
            ''' only after a successful ExecuteRename.
            ''' </summary>
            Public ReadOnly Property DialogResult() As DialogResult
                Get
                    Return Form.DialogResult
                End Get
            End Property

            Public Property RenameTextBox() As TextBox
                Get
                    Return m_RenameTextBox
                End Get
                Set(ByVal value As TextBox)
                    m_RenameTextBox = value
                End Set
            End Property

        #End Region

        #Region "Constructors"

            ''' <summary>
            ''' Assigning Application here starts Initialization, but only if OnPropertyChanging
            ''' reports the change.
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
            ''' Order matters here. The form and text box must exist before AddHandlers and FillData
            ''' use them. FillData runs after AddHandlers, so prefilling the text also fires the
            ''' TextChanged handler.
            ''' </summary>
            Private Sub Initialization()
                Manual = True
                Form = New Braretix.Scheduler.RenameItem()
                RenameTextBox() = Form.TextBox1
                AddHandlers()
                FillData(RenameTextBox, Application.PlatForm.DataManager.SelectedDataObject)
                Form.Manager = Me
                Manual = False
            End Sub

        #End Region

        #Region "Handlers"

        ''' <summary>
        ''' Every subscription here, including KeyDown, has a matching RemoveHandler in
        ''' RemoveHandlers. Add and remove handlers in pairs.
        ''' </summary>
        Private Sub AddHandlers()

            AddHandler m_RenameTextBox.TextChanged, AddressOf RenameTextBox_TextChanged

            AddHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
            AddHandler Form.ButtonOK.Click, AddressOf OK_Click
            AddHandler Form.ButtonCancel.Click, AddressOf Cancel_Click

            AddHandler m_RenameTextBox.KeyDown, AddressOf RenameTextBox_KeyDown

        End Sub

        Private Sub RemoveHandlers()
            RemoveHandler m_RenameTextBox.TextChanged, AddressOf RenameTextBox_TextChanged

            RemoveHandler m_Application.PropertyChanged, AddressOf ApplicationPropertyChanged
            RemoveHandler Form.ButtonOK.Click, AddressOf OK_Click
            RemoveHandler Form.ButtonCancel.Click, AddressOf Cancel_Click

            RemoveHandler m_RenameTextBox.KeyDown, AddressOf RenameTextBox_KeyDown

        End Sub

        #End Region

        #Region "Property Handlers"

            ''' <summary>
            ''' Leaves the decision to RunTime.OnPropertyChanging. PropertyChanged is raised, with
            ''' the new value before the old one, and True returned only when that call returns
            ''' True.
            ''' </summary>
            Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
                If RunTime.OnPropertyChanging(Of RenameItemManager)(Me, reference, value, name) Then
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
                ''' application's event. Only "Application" is acted on, and it reruns
                ''' Initialization.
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
            ''' True. Disposed is set on every call.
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

            Private Sub RenameTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            End Sub

            ''' <summary>
            ''' Blocks until ExecuteRename or Cancel_Click closes the form.
            ''' </summary>
            Public Sub Show()
                Form.ShowDialog()
            End Sub

            Private Sub OK_Click(ByVal sender As Object, ByVal e As EventArgs)
                ExecuteRename()
            End Sub

            ''' <summary>
            ''' Shared by the OK button and the Return key. Invalid text shows an error and keeps
            ''' the dialog open. Otherwise the selected object is renamed before the form closes
            ''' with OK. SelectedDataObject is read again here rather than reused from FillData.
            ''' </summary>
            Private Sub ExecuteRename()
                If Not IsCurrentDataValid() Then
                    ' The 32 in this message is written separately from the limit in
                    ' IsCurrentDataValid, so both must change together.
                    MessageBox.Show(String.Format("The name should be non-null string with maximum {0} letters.", 32), [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If

                Rename(RenameTextBox, Application.PlatForm.DataManager.SelectedDataObject)
                Form.DialogResult = DialogResult.OK
                Form.Close()
            End Sub

            Private Sub Cancel_Click(ByVal sender As Object, ByVal e As EventArgs)
                Form.Close()
            End Sub

            ''' <summary>
            ''' Trimming applies only to the emptiness test; the length limit uses the untrimmed
            ''' text. Example: "   " fails as empty and a 33-character name fails, while " ab " has
            ''' 4 characters, passes, and is stored with its spaces.
            ''' </summary>
            Private Function IsCurrentDataValid() As Boolean
                Dim result As Boolean
                If String.IsNullOrEmpty(RenameTextBox.Text.Trim) OrElse RenameTextBox.Text.Length > 32 Then
                    result = False
                Else
                    result = True
                End If

                Return result
            End Function

            ''' <summary>
            ''' Only Return triggers a rename; every other key is ignored here.
            ''' </summary>
            Private Sub RenameTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
                Select Case e.KeyCode
                    Case Keys.Return
                        ExecuteRename()
                End Select
            End Sub

            ''' <summary>
            ''' Anything that is not a Schedule is cast as a Calendar. The title shows Index + 1,
            ''' and because + binds tighter than &amp;, an Index of 0 gives "Rename Schedule 1".
            ''' </summary>
            Private Sub FillData(ByVal value As TextBox, ByVal currentItem As Object)
                Form.LabelValueType.Text = "New Name"
                If TypeOf currentItem Is Schedule Then
                    Form.Text = "Rename Schedule " & CType(currentItem, Schedule).Index + 1
                    Form.LabelValueType.Text = "New Name"
                    value.Text = CType(currentItem, Schedule).Name
                    Return
                End If
                Form.Text = "Rename Calendar " & CType(currentItem, Calendar).Index + 1
                value.Text = CType(currentItem, Calendar).Name
            End Sub

            ''' <summary>
            ''' Writes the untrimmed text to Name. As in FillData, an object that is not a Schedule
            ''' is cast as a Calendar.
            ''' </summary>
            Private Sub Rename(ByVal value As TextBox, ByVal currentItem As Object)
                If TypeOf currentItem Is Schedule Then
                    CType(currentItem, Schedule).Name = value.Text
                    Return
                End If
                CType(currentItem, Calendar).Name = value.Text
            End Sub

            #End Region

        #End Region

#End Region

    End Class

End Namespace
