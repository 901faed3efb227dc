' Holds ListViewGroup instances and reacts to property changes they report. Each reaction is a
' PropertyInfoBase in PropertyGroupeInfos, and the constructor registers one for "BackColor" built
' from the given color and White. OnPropertyChanged runs every reaction whose IsConcerned accepts
' the property name. The Manual flag stops a reaction that changes a group again from re-entering.
Imports Braretix.Scheduler.UI.Controls
Imports NLog

Namespace UI

    Public Class ListViewGroupList

        Inherits List(Of ListViewGroup)

#Region "Properties"

#Region "Logger"
        Private _Logger As Logger

        Protected Property Logger As Logger
            Get
                Return _Logger
            End Get
            Set(value As Logger)
                _Logger = value
            End Set
        End Property
#End Region

#Region "Manual"

#Region "Members"

        Private m_Manual As Boolean

#End Region

#Region "Properties"

        Public Property Manual As Boolean
            Get
                Return Me.m_Manual
            End Get
            Set(value As Boolean)
                Me.m_Manual = value
            End Set
        End Property

#End Region

#End Region

#Region "PropertyInfo"

#Region "Members"

        Private m_PropertyGroupeInfos As List(Of PropertyInfoBase)

#End Region

#Region "Properties"

        ''' <summary>
        ''' Created on first read, so the constructor can add to it without initializing the field.
        ''' </summary>
        Public ReadOnly Property PropertyGroupeInfos As List(Of PropertyInfoBase)
            Get

                If Me.m_PropertyGroupeInfos Is Nothing Then
                    Me.m_PropertyGroupeInfos = New List(Of PropertyInfoBase)()
                End If

                Return Me.m_PropertyGroupeInfos
            End Get
        End Property

#End Region

#End Region

#Region "Application"

#Region "Members"

        Private m_Application As SchedulerApplication

#End Region

#Region "Properties"

        Public Property Application As SchedulerApplication
            Get
                Return Me.m_Application
            End Get
            Protected Set(value As SchedulerApplication)
                Me.m_Application = value
            End Set
        End Property

#End Region

#End Region

#End Region

#Region "Constructors"

        Public Sub New(value As System.Drawing.Color)
            Me.Logger = LogManager.GetLogger(Utils.LoggerNameProvider.Model)

            Try
                ' A failure while building this entry is logged and swallowed, which leaves the
                ' list with no BackColor reaction.
                Me.PropertyGroupeInfos.Add(New PropertyGroupStateInfo(Of System.Drawing.Color, ListViewGroupList, ListViewGroup)(Me, "BackColor", value, System.Drawing.Color.White))
            Catch ex As Exception
                Me.Logger.[Error]("", ex)
            End Try
        End Sub

#End Region

#Region "Methodes"

#Region "Public"

        ''' <summary>
        ''' Manual is a re-entrancy guard: a group's BackColor setter calls back here, so nested
        ''' calls made while a notification runs are dropped. Manual is reset outside the Try, so an
        ''' exception in a reaction is logged and later notifications still run.
        ''' </summary>
        Public Sub OnPropertyChanged(name As String, value As Infragistics.Win.UltraWinListView.UltraListViewGroup)

            If Not Me.Manual Then
                Me.Manual = True

                Try
                    For Each tmp In Me.PropertyGroupeInfos

                        If tmp.IsConcerned(name) Then
                            tmp.Action(Me, value)
                        End If
                    Next
                Catch ex As Exception
                    Me.Logger.[Error]("", ex)
                End Try

                Me.Manual = False
            End If
        End Sub

#End Region

#End Region

    End Class

End Namespace
