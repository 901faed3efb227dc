' Edits a SmartSenseSchedule through the inherited generated property editor, with options that
' hide the schedule mode, schedule holder or value holder properties. On load, the form sets up
' help, saves the schedule, records each property's Browsable state and adjusts it, then builds
' the UI. On close, OK saves and Cancel cancels; any other result does neither. The recorded
' Browsable state is then restored. Schedule and the hide options must be set before the form
' loads, because they are read only at that point.
Imports Braretix.Gpl.Model
Imports System.Windows.Forms
Imports System.Drawing
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Settings
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ExceptionHandling
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports System.ComponentModel

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
Public Class SmartSenseScheduleConfigurationForm
    Inherits CommonPropertyContainerDynamicUIForm

#Region "Fields"
    ''' <summary>
    ''' Holds the Browsable value each schedule property had before the form changed it; a property
    ''' with no attribute counts as True.
    ''' </summary>
    Private m_InitialBrowsableState As New Dictionary(Of ObjectProperty, Boolean)
#End Region

#Region "Properties"

    Public Overloads Property Schedule() As SmartSenseSchedule
        Get
            Return Container
        End Get
        Set(ByVal value As SmartSenseSchedule)
            Container = value
        End Set
    End Property

    Public Sub New()
        MinimumSize = New System.Drawing.Size(350, 200)
        AutoSizeWhenBuilt = True
    End Sub

    ''' <summary>
    ''' Nothing passes through to the base; a container of any other type raises an
    ''' ArgumentException.
    ''' </summary>
    Protected Overrides Sub SetContainer(container As [Shared].Properties.IObjectPropertyContainer)
        If container IsNot Nothing AndAlso Not TypeOf container Is SmartSenseSchedule Then
            Throw New ArgumentException(String.Format("Only objects of type {0} can be specified as {1}'s container",
                                               GetType(SmartSenseSchedule).Name,
                                               MyBase.GetType().Name))
        Else
            MyBase.SetContainer(container)
        End If
    End Sub

    ''' <summary>
    ''' The schedule is saved before the browsable changes and the UI build, so the editor is
    ''' generated with the adjusted visibility.
    ''' </summary>
    Private Sub SmartSenseScheduleConfigurationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ConfigureHelp("2213")
        SaveChanges()
        EnsureBrowsableProperties()
        MyBase.BuildUI()
    End Sub

    Private Sub SmartSenseScheduleConfigurationForm_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        ' A result other than OK or Cancel leaves the schedule untouched but still restores
        ' visibility.
        Select Case DialogResult
            Case System.Windows.Forms.DialogResult.OK
                SaveChanges()
            Case System.Windows.Forms.DialogResult.Cancel
                CancelChanges()
        End Select

        RestorePropertiesInitialBrowsableState()
    End Sub

#End Region

#Region "Display options"

    ''' <summary>
    ''' The three hide flags are applied only in EnsureBrowsableProperties, so changing them after
    ''' load has no effect on the current editor.
    ''' </summary>
    Private _HideScheduleMode As Boolean
    Public Property HideScheduleMode As Boolean
        Get
            Return _HideScheduleMode
        End Get
        Set(value As Boolean)
            _HideScheduleMode = value
        End Set
    End Property

    Private _HideScheduleHolder As Boolean
    Public Property HideScheduleHolder As Boolean
        Get
            Return _HideScheduleHolder
        End Get
        Set(value As Boolean)
            _HideScheduleHolder = value
        End Set
    End Property

    Private _HideValueHolder As Boolean
    Public Property HideValueHolder As Boolean
        Get
            Return _HideValueHolder
        End Get
        Set(value As Boolean)
            _HideValueHolder = value
        End Set
    End Property

#End Region

#Region "Methods"

    Public Sub EnsureBrowsableProperties()
        m_InitialBrowsableState.Clear()
        ' Schedule.Properties is read without a null check, unlike SaveChanges and CancelChanges,
        ' so a schedule must be assigned first.
        For Each prop As ObjectProperty In Schedule.Properties
            Dim initialBrowsable As Boolean = True
            Dim attrib = prop.GetAttribute(Of BrowsableAttribute)()
            If attrib IsNot Nothing Then
                initialBrowsable = attrib.Browsable
            End If
            m_InitialBrowsableState.Add(prop, initialBrowsable)

            ' For now show all smartsense custom properties
            Select Case True
                ' Select Case True takes the first case that holds. For example, the ScheduleMode
                ' property is hidden when HideScheduleMode is set, whatever type its value has.
                Case (prop Is Schedule.ScheduleMode AndAlso HideScheduleMode)
                    prop.AddAttribute(New BrowsableAttribute(False))

                ' The holder cases test the type of each property's current value, not the
                ' property itself.
                Case TypeOf prop.Value Is SmartSenseScheduleHolder AndAlso HideScheduleHolder
                    prop.AddAttribute(New BrowsableAttribute(False))

                Case TypeOf prop.Value Is SmartSenseValueHolder AndAlso HideValueHolder
                    prop.AddAttribute(New BrowsableAttribute(False))

                Case Else
                    ' For example, a property holding a SmartSenseValueHolder with HideValueHolder
                    ' off lands here, and it is made visible if it was hidden.
                    If Not initialBrowsable Then
                        ' Set the custom property browsable
                        prop.AddAttribute(New BrowsableAttribute(True))
                    End If
            End Select
        Next
    End Sub

    Public Sub RestorePropertiesInitialBrowsableState()
        For Each pair As KeyValuePair(Of ObjectProperty, Boolean) In m_InitialBrowsableState
            ' Restore the initial browsable value
            pair.Key.AddAttribute(New BrowsableAttribute(pair.Value))
        Next
        m_InitialBrowsableState.Clear()
    End Sub

    Private Sub ConfigureHelp(helpKeywordTopicId As String)
        HelpProvider1.SetHelpKeyword(Me, helpKeywordTopicId)
        HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        HelpProvider1.ShowHelpOnHelpButtonClicked = True
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        HelpButton = True
    End Sub


    ''' <summary>
    ''' Both Save and Cancel are skipped when no schedule is assigned.
    ''' </summary>
    Private Sub SaveChanges()
        If Schedule IsNot Nothing Then
            Schedule.Save()
        End If
    End Sub

    Private Sub CancelChanges()
        If Schedule IsNot Nothing Then
            Schedule.Cancel()
        End If
    End Sub

#End Region

End Class
End Namespace
