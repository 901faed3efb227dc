' Holds the application-wide state of the scheduler for one hosting MainControl. That state
' includes registry-backed file settings, date and time formats, toolbar and status-bar handles,
' schedule and calendar name maps, and the managers, controls and buttons the rest of the class
' works with. The constructor fixes the startup order. The newest instance becomes the shared
' Instance, and the toolbars manager is set before menus are built on it. Actions are then
' gathered, registry settings and culture formats read, and controls, handlers and popup menus set
' up while Manual is True. Most setters hand the backing field, the new value and the property
' name to OnPropertyChanging instead of assigning the field themselves. StartingDate, Instance and
' the instance counter are shared by every instance.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Globalization
Imports Braretix.Gpl.Info.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Rest
Imports Braretix.Scheduler.Info.Bacnet
Imports Braretix.Scheduler.Info.Odm
Imports Braretix.Scheduler.PlatForms
Imports Braretix.Scheduler.sdxData
Imports Braretix.Scheduler.UI
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Enums.Attributes
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Items.Exceptions
Imports Braretix.Scheduler.UI.Items.Obsolete
Imports Braretix.Scheduler.UI.Items.Opeartions
Imports Braretix.Scheduler.UI.Managers
Imports Braretix.Scheduler.User_Interfaces
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Runtime
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports Braretix.Shared.Data
Imports Infragistics.Win.UltraWinTree
Imports NLog
Imports System.ComponentModel.Design.Serialization
Imports Braretix.Gpl.Info

Partial Public Class SchedulerApplication
    Implements IDisposable

    Public Const DefaultEditorType As EditorType = EditorType.UInteger

    Public Const MaximumWeeks As Integer = 7
    ''' <summary>
    ''' The standard .NET custom format for the full weekday name, so formatting a date with it
    ''' gives a name such as Monday under an English culture.
    ''' </summary>
    Public Const DayNameFormat As String = "dddd"
    Public Const MaximumVisibleWeeks As Integer = 6

    ''' <summary>
    ''' Created disabled with a 1000 ms interval. Being a System.Timers.Timer, its Elapsed event
    ''' fires on a thread-pool thread unless a SynchronizingObject is set. WithEvents lets Handles
    ''' clauses in the class bind to it.
    ''' </summary>
    Private WithEvents InfoClearTimer As Timers.Timer = New Timers.Timer() With {.Enabled = False, .Interval = 1000}
    ''' <summary>
    ''' NLog hands back the same logger for the same name, so every instance shares the UI logger.
    ''' </summary>
    Protected Property Logger As Logger = LogManager.GetLogger(Utils.LoggerNameProvider.UI)

    Public Const GroupEditorTypeKey As String = "OptionSetEditorType"
    Public Const EnumModifiableDefault As Boolean = False

    ''' <summary>
    ''' Shared across instances. The constructor increments it and copies the result into
    ''' InstanceID, so the first instance gets 1 and the second gets 2.
    ''' </summary>
    Private Shared InstanceCount As Integer = 0
    Private Const AutoCheckDeviceStatusCountMax As Integer = 15
    Public Const EnableEnumPicker As Boolean = False
    Public Const DefaultValueInEffectivePeriodPage As Boolean = False
    Friend Const RegistryStartDirName As String = "Directory"
    Friend Const RegistryFileName As String = "FileName"
    ''' <summary>
    ''' Template for the settings key: {0} takes the company name and {1} the product name. For
    ''' example, it becomes Software\Unknown\NoName\Settings when both OdmInfo values are empty.
    ''' </summary>
    Private Const RegistryPath As String = "Software\{0}\{1}\Settings"
    Friend Const AllowAllDayEvents As Boolean = False

    Private m_AsPlugin As Boolean = True
    Private m_CurrentRegistryPath As String
    Private m_MainControl As MainControl
    Private m_Disposed As Boolean
    ''' <summary>
    ''' Starts True. The constructor sets it True again before building controls and False once that
    ''' block ends.
    ''' </summary>
    Private m_Manual As Boolean = True
    Private m_DemoMode As Boolean = False
    Private m_MainForm As System.Windows.Forms.Form
    Private m_ToolBarsManager As UltraToolbarsManager

    ''' <summary>
    ''' Shared, so each new instance resets it to today for all instances. SpecialDayDate is derived
    ''' from it.
    ''' </summary>
    Private Shared m_StartingDate As Date
    Private m_CustomEnumType As Type
    ''' <summary>
    ''' The initial pattern is only in effect until the constructor replaces it with the current
    ''' culture's short date pattern.
    ''' </summary>
    Private m_DateFormat As String = "M/d/yyyy"
    Private m_TimeFormat As String
    Private m_ScheduleManager As ScheduleManager
    Private m_CalendarManager As CalendarManager
    ''' <summary>
    ''' Filled by Tool.Attribute.FillActionCollection during construction, mapping each string key
    ''' to its list of commands.
    ''' </summary>
    Private m_Functions As Dictionary(Of String, List(Of UI.Enums.Command)) = New Dictionary(Of String, List(Of UI.Enums.Command))
    Private m_MainMenu As UltraToolbar
    Private m_Toolbar As UltraToolbar
    Private m_StatusBar As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
    Private m_InstanceID As Integer
    Private m_PlatForm As PlatForm
    Private m_Device As IDevice
    Private m_ObjectServer As IObjectServer
    ''' <summary>
    ''' Backing field of the shared Instance; each constructed application overwrites it with
    ''' itself, so it holds the newest one.
    ''' </summary>
    Private Shared m_Instance As SchedulerApplication
    Private m_ControlType As ControlType = ControlType.CalendarType
    Private m_ComboBoxCurrentControl As ComboBox
    ' The item whose object the editors show: picked again, it is not reloaded over the edits not yet kept in it.
    Private m_ComboBoxCurrentItem As Object
    Private m_StateButtons As Dictionary(Of String, Win.Controls.Office2007StateButton) = New Dictionary(Of String, Win.Controls.Office2007StateButton)
    Private m_Controls As Dictionary(Of String, Control) = New Dictionary(Of String, Control)

    Private m_MouseDownLocation As Point
    Private m_Buttons As Dictionary(Of String, Win.Controls.Office2007StateButton) = New Dictionary(Of String, Win.Controls.Office2007StateButton)

    Private m_CurrentView As CurrentView

    ''' <summary>
    ''' WithEvents so the list's own events can be handled by Handles clauses in the class.
    ''' </summary>
    Private WithEvents m_SavedItems As PowerList(Of SavedItem) = New PowerList(Of SavedItem)

    Private m_IControlManagers As New List(Of IControlManager)

    Private m_AppointmentEditing As Boolean = False
    Private m_EnumModifiable As Boolean = False
    Private m_BooleanEnumModifiable As Boolean = False
    ''' <summary>
    ''' Both colour fields take their starting values from the Tool.Color helpers when the instance
    ''' is created.
    ''' </summary>
    Private m_AppointmentColor As Color = Tool.Color.AppointmentColor()
    Private m_AppointmentErrorColor As Color = Tool.Color.AppointmentErrorColor()
    Private m_DeviceDateTimeFormat As String
    Private m_ValidListViewImage As Bitmap
    Private m_InvalidListViewImage As Bitmap
    Private m_WarningListViewImage As Bitmap
    Private m_StartDirectory As String
    Private m_FileName As String

    Private m_CtrlKeyDown As Boolean = False
    Private m_Closing As Boolean = False
    Private m_Disposing As Boolean = False

    ''' <summary>
    ''' The constructor stores the caller's dictionaries by reference without copying them. Changes
    ''' made to them by either side are therefore seen by both.
    ''' </summary>
    Private m_ScheduleNames As Dictionary(Of Integer, String)
    Private m_CalendarNames As Dictionary(Of Integer, String)

    Private m_DateRangeAnyRuleOnAction As Boolean = False

    ''' <summary>
    ''' Keyed by string name. ModifiedTypeNames below goes the other way, from Type to a name.
    ''' </summary>
    Private m_RemovedTypes As Dictionary(Of String, Type) = New Dictionary(Of String, Type)
    Private m_ModifiedTypeNames As Dictionary(Of Type, String) = New Dictionary(Of Type, String)

    Friend Property Loading As Boolean = False
    Private m_LoadingData As LoadingData = Nothing
    Private m_DatabaseHolder As IScheduleCalendarDataHolder

    ''' <summary>
    ''' Set only by the constructor that takes a data holder, and only after the chained constructor
    ''' has returned. It is therefore Nothing throughout construction, and stays Nothing for
    ''' instances built from name dictionaries.
    ''' </summary>
    Public ReadOnly Property DatabaseHolder As IScheduleCalendarDataHolder
        Get
            Return m_DatabaseHolder
        End Get
    End Property

    Public Property Disabled() As Boolean

    ''' <summary>
    ''' Lazily created on first read, so the getter does not return Nothing. Assigning Nothing makes
    ''' the next read create a fresh LoadingData.
    ''' </summary>
    Public Property LoadingData As LoadingData
        Get
            If m_LoadingData Is Nothing Then
                m_LoadingData = New LoadingData()
            End If
            Return m_LoadingData
        End Get
        Set(value As LoadingData)
            m_LoadingData = value
        End Set
    End Property

    ''' <summary>
    ''' Only this class and derived classes can change it; everyone else can read it.
    ''' </summary>
    Public Property Disposing As Boolean
        Get
            Return m_Disposing
        End Get
        Protected Set(ByVal value As Boolean)
            m_Disposing = value
        End Set
    End Property

    Public ReadOnly Property DateRangeAnyRuleOnAction() As Boolean
        Get
            Return m_DateRangeAnyRuleOnAction
        End Get
    End Property


    ''' <summary>
    ''' Auto-properties paired with InfoClearTimer; both start at 0.
    ''' </summary>
    Private Property InfoClearTimerCount As Integer
    Private Property InfoClearTimerCountMax As Integer

    Public Property CtrlKeyDown As Boolean
        Get
            Return m_CtrlKeyDown
        End Get
        Set(ByVal value As Boolean)
            m_CtrlKeyDown = value
        End Set
    End Property

    ''' <summary>
    ''' Like most setters here, it passes the field, the incoming value and the property name to
    ''' OnPropertyChanging rather than assigning the field itself.
    ''' </summary>
    Public Property AsPlugin As Boolean
        Get
            Return m_AsPlugin
        End Get
        Set(ByVal value As Boolean)
            OnPropertyChanging(m_AsPlugin, value, "AsPlugin")
        End Set
    End Property

    Public Property CurrentRegistryPath() As String
        Get
            Return m_CurrentRegistryPath
        End Get
        Set(ByVal value As String)
            m_CurrentRegistryPath = value
        End Set
    End Property

    Public Property StartDirectory() As String
        Get
            Return m_StartDirectory
        End Get
        Set(ByVal value As String)
            m_StartDirectory = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
        End Set
    End Property

    Public Property ValidListViewImage() As Bitmap
        Get
            Return m_ValidListViewImage
        End Get
        Set(ByVal value As Bitmap)
            m_ValidListViewImage = value
        End Set
    End Property

    Public Property InvalidListViewImage() As Bitmap
        Get
            Return m_InvalidListViewImage
        End Get
        Set(ByVal value As Bitmap)
            m_InvalidListViewImage = value
        End Set
    End Property

    Public Property WarningListViewImage() As Bitmap
        Get
            Return m_WarningListViewImage
        End Get
        Set(ByVal value As Bitmap)
            m_WarningListViewImage = value
        End Set
    End Property

    ''' <summary>
    ''' The constructor builds it from DateFormat and TimeFormat joined by one space.
    ''' </summary>
    Public Property DeviceDateTimeFormat As String
        Get
            Return m_DeviceDateTimeFormat
        End Get
        Set(value As String)
            OnPropertyChanging(m_DeviceDateTimeFormat, value, "DeviceDateTimeFormat")
        End Set
    End Property
    Public Property AppointmentColor() As Color
        Get
            Return m_AppointmentColor
        End Get
        Set(ByVal value As Color)
            OnPropertyChanging(m_AppointmentColor, value, "AppointmentColor")
        End Set
    End Property

    Public Property AppointmentErrorColor() As Color
        Get
            Return m_AppointmentErrorColor
        End Get
        Set(ByVal value As Color)
            m_AppointmentErrorColor = value
            OnPropertyChanging(m_AppointmentErrorColor, value, "AppointmentErrorColor")
        End Set
    End Property

    Public Property EnumModifiable As Boolean
        Get
            Return m_EnumModifiable
        End Get
        Protected Set(value As Boolean)
            OnPropertyChanging(m_EnumModifiable, value, "EnumModifiable")
        End Set
    End Property

    Public Property BooleanEnumModifiable As Boolean
        Get
            Return m_BooleanEnumModifiable
        End Get
        Protected Set(value As Boolean)
            OnPropertyChanging(m_BooleanEnumModifiable, value, "BooleanEnumModifiable")
        End Set
    End Property


    Public Property AppointmentEditing As Boolean
        Get
            Return m_AppointmentEditing
        End Get
        Set(ByVal value As Boolean)
            m_AppointmentEditing = value
        End Set
    End Property

    ''' <summary>
    ''' Used for read only purpose.
    ''' </summary>
    Public ReadOnly Property IControlManagers() As List(Of IControlManager)
        Get
            Return m_IControlManagers
        End Get
    End Property

    Public ReadOnly Property SavedItems() As PowerList(Of SavedItem)
        Get
            Return m_SavedItems
        End Get
    End Property

    Public Property CurrentView As CurrentView
        Get
            Return m_CurrentView
        End Get
        Protected Set(ByVal value As CurrentView)
            OnPropertyChanging(m_CurrentView, value, "CurrentView")
        End Set
    End Property

    Public Property MouseDownLocation As Point
        Get
            Return m_MouseDownLocation
        End Get
        Set(ByVal value As Point)
            OnPropertyChanging(m_MouseDownLocation, value, "MouseDownLocation")
        End Set
    End Property

    Public ReadOnly Property StateButtons() As Dictionary(Of String, Win.Controls.Office2007StateButton)
        Get
            Return m_StateButtons
        End Get
    End Property

    Public Property ComboBoxCurrentControl() As ComboBox
        Get
            Return m_ComboBoxCurrentControl
        End Get
        Protected Set(ByVal value As ComboBox)
            OnPropertyChanging(m_ComboBoxCurrentControl, value, "ComboBoxCurrentControl")
        End Set
    End Property

    Public Property ControlType As ControlType
        Get
            Return m_ControlType
        End Get
        Protected Set(ByVal value As ControlType)
            OnPropertyChanging(m_ControlType, value, "ControlType")
        End Set
    End Property

    ''' <summary>
    ''' Shared: reading it from anywhere gives the newest constructed application, not necessarily
    ''' the one a given control belongs to.
    ''' </summary>
    Public Shared Property Instance As SchedulerApplication
        Get
            Return m_Instance
        End Get
        Protected Set(ByVal value As SchedulerApplication)
            m_Instance = value
        End Set
    End Property

    Public Property ObjectServer As IObjectServer
        Get
            Return m_ObjectServer
        End Get
        Protected Set(ByVal value As IObjectServer)
            OnPropertyChanging(m_ObjectServer, value, "ObjectServer")
        End Set
    End Property

    Public Shared ReadOnly Property HelpFileNamePath() As String
        Get
            ' Path.Combine returns HelpFileName alone if that value is already a rooted path;
            ' otherwise it is resolved beside the executable's startup folder.
            Return IO.Path.Combine(Application.StartupPath, OdmInfo.HelpFileName)
        End Get
    End Property

    Public Property Device As IDevice
        Get
            Return m_Device
        End Get
        Friend Set(value As IDevice)
            OnPropertyChanging(m_Device, value, "Device")
        End Set
    End Property


    Public Property PlatForm() As PlatForm
        Get
            Return m_PlatForm
        End Get
        Protected Set(ByVal value As PlatForm)
            OnPropertyChanging(m_PlatForm, value, "PlatForm")
        End Set
    End Property

    Public Property InstanceID() As Integer
        Get
            Return m_InstanceID
        End Get
        Protected Set(ByVal value As Integer)
            OnPropertyChanging(m_InstanceID, value, "InstanceID")
        End Set
    End Property

    Friend Property MainMenu() As UltraToolbar
        Get
            Return m_MainMenu
        End Get
        Set(ByVal Value As UltraToolbar)
            OnPropertyChanging(m_MainMenu, Value, "MainMenu")
        End Set
    End Property

    Friend Property Toolbar() As UltraToolbar
        Get
            Return m_Toolbar
        End Get
        Set(ByVal Value As UltraToolbar)
            OnPropertyChanging(m_Toolbar, Value, "Toolbar")
        End Set
    End Property

    Friend Property StatusBar() As Infragistics.Win.UltraWinStatusBar.UltraStatusBar
        Get
            Return m_StatusBar
        End Get
        Set(ByVal Value As Infragistics.Win.UltraWinStatusBar.UltraStatusBar)
            OnPropertyChanging(m_StatusBar, Value, "StatusBar")
        End Set
    End Property

    Public ReadOnly Property Functions() As Dictionary(Of String, List(Of UI.Enums.Command))
        Get
            Return m_Functions
        End Get
    End Property


    Public Property ScheduleManager As ScheduleManager
        Get
            Return m_ScheduleManager
        End Get
        Friend Set(ByVal value As ScheduleManager)
            OnPropertyChanging(m_ScheduleManager, value, "ScheduleManager")
        End Set
    End Property

    Public Property CalendarManager As CalendarManager
        Get
            Return m_CalendarManager
        End Get
        Friend Set(value As CalendarManager)
            OnPropertyChanging(m_CalendarManager, value, "CalendarManager")
        End Set
    End Property

    Public Property DateFormat As String
        Get
            Return m_DateFormat
        End Get
        Set(value As String)
            OnPropertyChanging(m_DateFormat, value, "DateFormat")
        End Set
    End Property

    ''' <summary>
    ''' Assigns the field directly, without the OnPropertyChanging call that DateFormat's setter
    ''' makes.
    ''' </summary>
    Public Property TimeFormat As String
        Get
            Return m_TimeFormat
        End Get
        Set(value As String)
            m_TimeFormat = value
        End Set
    End Property

    Public Property Manual() As Boolean
        Get
            Return m_Manual
        End Get
        Set(ByVal Value As Boolean)
            OnPropertyChanging(m_Manual, Value, "Manual")
        End Set
    End Property

    Public Property DemoMode() As Boolean
        Get
            Return m_DemoMode
        End Get
        Set(ByVal Value As Boolean)
            OnPropertyChanging(m_DemoMode, Value, "DemoMode")
        End Set
    End Property


    Public Property Disposed() As Boolean
        Get
            Return m_Disposed
        End Get
        Protected Set(ByVal Value As Boolean)
            OnPropertyChanging(m_Disposed, Value, "Disposed")
        End Set
    End Property

    Public Property MainControl() As MainControl
        Get
            Return m_MainControl
        End Get
        Friend Set(ByVal Value As MainControl)
            OnPropertyChanging(m_MainControl, Value, "MainControl")
        End Set
    End Property

    Public Property MainForm As System.Windows.Forms.Form
        Get
            Return m_MainForm
        End Get
        Set(ByVal Value As System.Windows.Forms.Form)

            OnPropertyChanging(m_MainForm, Value, "MainForm")
        End Set
    End Property

    Public Property ToolBarsManager() As UltraToolbarsManager
        Get
            Return m_ToolBarsManager
        End Get
        Set(ByVal Value As UltraToolbarsManager)
            OnPropertyChanging(m_ToolBarsManager, Value, "ToolBarsManager")
        End Set
    End Property

    Public Shared Property StartingDate As Date
        Get
            Return m_StartingDate
        End Get
        Set(ByVal value As Date)
            m_StartingDate = value
        End Set
    End Property

    ''' <summary>
    ''' Always seven days after the shared StartingDate, so it moves whenever a new instance resets
    ''' StartingDate to today.
    ''' </summary>
    Public Shared ReadOnly Property SpecialDayDate As Date
        Get
            Return StartingDate.AddDays(7)
        End Get
    End Property

    Private Property CustomEnumType() As Type
        Get
            Return m_CustomEnumType
        End Get
        Set(ByVal Value As Type)
            OnPropertyChanging(m_CustomEnumType, Value, "CustomEnumType")
        End Set
    End Property

    Public ReadOnly Property Controls() As Dictionary(Of String, System.Windows.Forms.Control)
        Get
            Return m_Controls
        End Get
    End Property

    Friend ReadOnly Property ScheduleNames As Dictionary(Of Integer, String)
        Get
            Return m_ScheduleNames
        End Get
    End Property

    Friend ReadOnly Property CalendarNames As Dictionary(Of Integer, String)
        Get
            Return m_CalendarNames
        End Get
    End Property


    Friend ReadOnly Property RemovedTypes As Dictionary(Of String, Type)
        Get
            Return m_RemovedTypes
        End Get
    End Property

    Friend ReadOnly Property ModifiedTypeNames As Dictionary(Of Type, String)
        Get
            Return m_ModifiedTypeNames
        End Get
    End Property

    Public Event CommandingAction As CommandingActionEventHandler

    Public Event AddingAppointmentBySeriliazation As AddingAppointmentBySeriliazationEventHandler

    Public Event EditingRequest As EditingRequestEventHandler

    Public Event PropertyChanged As PropertyChangedEventHandler

    Public Sub New(ByVal value As MainControl, ByVal dataHolder As IScheduleCalendarDataHolder)
        ' The name dictionaries are fetched from the holder before the holder itself is stored. A
        ' Nothing holder therefore fails here, before any initialisation runs.
        Me.New(value, dataHolder.GetScheduleNames(), dataHolder.GetCalendarNames())

        m_DatabaseHolder = dataHolder
    End Sub

    Public Sub New(ByVal value As MainControl, ByVal listScheduleNames As Dictionary(Of Integer, String),
                   ByVal listCalendarNames As Dictionary(Of Integer, String))
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Registers this instance as the shared Instance before anything else, so code reached
            ' during initialisation through Instance sees this application.
            Instance = Me
            m_ScheduleNames = listScheduleNames
            m_CalendarNames = listCalendarNames
            InstanceCount = InstanceCount + 1
            ' InstanceID comes from the shared counter just incremented, e.g. the third
            ' construction in a process gets 3.
            InstanceID = InstanceCount
            Manual = True
            ' The inner Try lets a failure anywhere in control setup be logged while the later
            ' reset steps still run. The outer Try covers those steps and the skin override.
            Try
                Cursor.Current = Cursors.WaitCursor
                StartingDate = Date.Today
                MainControl = value
                MainForm = value.ParentForm
                ' Must run before InitializeMenu, which is handed the ToolBarsManager this call
                ' sets up.
                SetToolbarsManager()
                InitializeMenu(ToolBarsManager)
                Tool.Attribute.FillActionCollection(Me, Functions)
                ErrorManager.UseNLog = True
                ' Reads the registry before the formats and controls are set up, so FileName and
                ' StartDirectory are already loaded by then.
                InitializeRegisrySettings()
                ' Replaces the initial M/d/yyyy with the culture's short date pattern.
                DateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
                TimeFormat = GetShortTimePartten()
                ' Depends on the two lines above having run: with DateFormat M/d/yyyy and
                ' TimeFormat h:mm tt, this gives M/d/yyyy h:mm tt.
                DeviceDateTimeFormat = DateFormat & " " & TimeFormat
                InitializeMainControls()

                InitializeIndicatorTools()
                ' Handlers are added only after the indicator tools and control collection exist,
                ' and popup tools after that.
                InitializeControlCollection()
                AddHandlers()
                InitializePopupmenuTools()
                MainControl.StateButtonDay.Checked = True
                CurrentView = CurrentView.WeekView
            Catch ex As Exception
                Logger.Error("", ex)
            End Try
            ' Reached even when the inner block failed, so Manual does not stay True after a
            ' partial initialisation.
            Manual = False

            ' Starts the day view at sixty-minute slots, checking the matching state button and
            ' applying that scale.
            InitializeTimeScaling(DayViewTimeScalingMenu.SixtyMinutes)

            ResetMenuToolbarAvailabilities()
            UpdateServerLevelControls(False)
            ' No device yet: File › Remove hidden and the status bar's "No Device", as after a device is left.
            ResetEnumItemsVisibilities(ControlType)
            UpdateConnectionStatus(True)

            'Allows override of skin appearance
            If CustomizablePropertyManager.Exists(Me.GetType(), "ChangeSkin") Then
                CustomizablePropertyManager.InvokeMethod("Window", m_MainForm)
                CustomizablePropertyManager.InvokeMethod("Schedule", DirectCast(m_MainForm, Main).MainControl1)
            End If

        Catch ex As Exception
            Logger.Error("Error occurred while creating the application instance.", ex)
        End Try
        ' Sits after the outer Try, and both Try blocks swallow their exceptions, so the wait
        ' cursor is reset whether construction succeeded or not.
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub InitializeRegisrySettings()
        ' IIf evaluates both branches before choosing. An empty or Nothing company name falls back
        ' to Unknown, and an empty product name falls back to NoName.
        Dim groupName As String = CStr(IIf(Not String.IsNullOrEmpty(Gpl.Info.Odm.OdmInfo.CompanyName), Gpl.Info.Odm.OdmInfo.CompanyName, "Unknown"))
        Dim programName As String = CStr(IIf(Not String.IsNullOrEmpty(OdmInfo.ProductName), OdmInfo.ProductName, "NoName"))

        ' With the fallbacks this is always a complete path, such as
        ' Software\Unknown\NoName\Settings.
        CurrentRegistryPath = String.Format(RegistryPath, groupName, programName)

        ' Both values default to an empty string when the registry value is absent.
        FileName = Tool.Registry.GetData(CurrentRegistryPath, RegistryFileName, "")
        StartDirectory = Tool.Registry.GetData(CurrentRegistryPath, RegistryStartDirName, "")
    End Sub

    Private Sub InitializeTimeScaling(ByVal index As DayViewTimeScalingMenu)
        ' The enum member's name doubles as the key of the state button to check, e.g.
        ' SixtyMinutes.
        CheckStateButton(index.ToString, True)
        ' The scale settings come from the ToolAttribute attached to that enum member, not from
        ' the enum value itself.
        ChangingTimeScaling(Tool.Attribute.GetEnumMemberAttribute(Of UI.Enums.Attributes.ToolAttribute)(index))
    End Sub

    Private Sub InitializeControlType()
        ' Ends with ControlType at ScheduleType whatever it started as. Starting from NoneType, it
        ' passes through CalendarType first, so the setter runs twice.
        If ControlType = ControlType.NoneType Then
            ControlType = ControlType.CalendarType
        End If
        ControlType = ControlType.ScheduleType
    End Sub

End Class
