' Stores three label format strings on top of the inherited axis settings, acting as plain storage
' that neither parses nor checks them.
Imports System

Namespace Graphics.TrendLog
''' <summary>
''' Format strings for date-time axis labels. No defaults are set, so each property is Nothing until
''' assigned.
''' </summary>
Public Class DateTimeAxisSettings
    Inherits Axisettings
    ''' <summary>
    ''' Backing fields for the properties below; each setter stores the value as given, so an empty
    ''' or Nothing format passes through unchanged.
    ''' </summary>
    Private m_RegionalFormat As String
    Private m_MarkMainNameFormat As String
    Private m_AxisMainNameFormat As String

    Public Property RegionalFormat() As String
        Get
            Return m_RegionalFormat
        End Get
        Set(ByVal value As String)
            m_RegionalFormat = value
        End Set
    End Property

    Public Property MarkMainNameFormat() As String
        Get
            Return m_MarkMainNameFormat
        End Get
        Set(ByVal value As String)
            m_MarkMainNameFormat = value
        End Set
    End Property

    Public Property AxisMainNameFormat() As String
        Get
            Return m_AxisMainNameFormat
        End Get
        Set(ByVal value As String)
            m_AxisMainNameFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Only hands the owning axis to the base constructor; none of the format fields are set here.
    ''' </summary>
    Public Sub New(ByVal owner As AxisInfo)
        MyBase.New(owner)
    End Sub
End Class
End Namespace
