' Event data for adding an appointment: the DCAppointment is fixed at construction and exposed
' read-only, while the EventManager owner and the Cancel flag stay writable after the arguments
' are created.
Imports System.Xml.Serialization
Imports Braretix.Scheduler.UI.Enums
Imports Braretix.Scheduler.UI.Items
Imports Braretix.Scheduler.UI.Managers

Namespace UI.Events

    Public Class AddingAppointmentArgs
        Inherits EventArgs

#Region "Properties"

#Region "Owner"

#Region "Members"

        Private m_Owner As EventManager

#End Region

#Region "Properties"

        Public Property Owner As EventManager
            Get
                Return Me.m_Owner
            End Get
            Set(value As EventManager)
                Me.m_Owner = value
            End Set
        End Property

#End Region

#End Region

#Region "Appointment"

#Region "Members"

        Private m_Appointment As DCAppointment

#End Region

#Region "Properties"

        Public ReadOnly Property Appointment As DCAppointment
            Get
                Return Me.m_Appointment
            End Get
        End Property

#End Region

#End Region

#Region "Concel"

#Region "Members"

        ''' <summary>
        ''' Starts as False; besides Owner it is the only value a receiver of these arguments can
        ''' change.
        ''' </summary>
        Private m_Cancel As Boolean

#End Region

#Region "Properties"

        Public Property Cancel As Boolean
            Get
                Return Me.m_Cancel
            End Get
            Set(value As Boolean)
                Me.m_Cancel = value
            End Set
        End Property

#End Region

#End Region

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Owner is not taken here and stays Nothing until it is assigned separately.
        ''' </summary>
        Public Sub New(value As DCAppointment)
            Me.m_Appointment = value
        End Sub

#End Region

    End Class

End Namespace
