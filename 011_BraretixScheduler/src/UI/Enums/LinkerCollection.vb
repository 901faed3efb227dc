' A list of Linker bindings that belongs to an application and is given a sequential id when
' built. Its Manual flag makes every linker ignore control events, so values move into the
' destination objects only when SetValuesFromControls is called.
Namespace UI.Enums
    Public Class LinkerCollection
        Inherits List(Of Linker)

        ''' <summary>
        ''' A shared counter across all instances: the first collection built gets Id 1, the next Id
        ''' 2, and so on.
        ''' </summary>
        Public Shared Ids As Integer = 0

        Private m_Id As Integer
        Public Property Id As Integer
            Get
                Return Me.m_Id
            End Get
            Protected Set(ByVal value As Integer)
                Me.m_Id = value
            End Set
        End Property

        Private m_Application As SchedulerApplication
        Public Property Application() As SchedulerApplication
            Get
                Return m_Application
            End Get
            Protected Set(ByVal value As SchedulerApplication)
                m_Application = value
            End Set
        End Property

        Private m_Manual As Boolean = False
        ''' <summary>
        ''' While True, each Linker's TextChanged handler skips the write, so the values wait for
        ''' SetValuesFromControls.
        ''' </summary>
        Public Property Manual() As Boolean
            Get
                Return m_Manual
            End Get
            Set(value As Boolean)
                m_Manual = value
            End Set
        End Property


        Public Sub New(ByVal app As SchedulerApplication)
            Me.Application = app
            LinkerCollection.Ids += 1
            Me.Id = LinkerCollection.Ids
        End Sub

        ''' <summary>
        ''' Pushes every linker's control value in list order, with the same conversion and Nothing
        ''' checks as a single edit.
        ''' </summary>
        Public Sub SetValuesFromControls()
            For Each link As Linker In Me
                link.SetDestinationItemValueFromControl()
            Next
        End Sub
    End Class
End Namespace
