' Holds a RenameItemManager handed in by the caller and, when the screen loads, points its help
' provider at the application's help file.
Option Strict On
Option Explicit On
Option Infer Off

Imports Braretix.Scheduler.UI.Managers

Public Class RenameItem

#Region " Class Members "
    '-------------------------------------------------------------------------------------
    Private m_Manager As RenameItemManager
    '-------------------------------------------------------------------------------------

#End Region

#Region " Constructor "
    '-------------------------------------------------------------------------------------
#End Region

#Region " Class Properties "
    '-------------------------------------------------------------------------------------
    Public Property Manager As RenameItemManager
        Get
            ' Gives back whatever was last assigned; within this file only the setter below writes
            ' the field, so it stays Nothing until a caller sets it.
            Return Me.m_Manager
        End Get
        Set(value As RenameItemManager)
            ' Stores the reference as given, with no Nothing check.
            Me.m_Manager = value
        End Set
    End Property

    '-------------------------------------------------------------------------------------


#End Region

#Region " Screen Events "
    '-------------------------------------------------------------------------------------
    Private Sub RenameItem_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Read from SchedulerApplication at each load, so this screen's help uses whatever
        ' HelpFileNamePath holds at that moment.
        Me.HelpProvider1.HelpNamespace = SchedulerApplication.HelpFileNamePath
    End Sub
    '-------------------------------------------------------------------------------------

#End Region

End Class
