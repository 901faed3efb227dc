Imports Braretix.Shared.Workers

Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Base class for all change synchronization work items.
    ''' </summary>
    Public MustInherit Class ChangeSynchronizationWorkItem
        Inherits WorkItem

        ' Property fields.
        Private _Project As Project
        Private _Identifier As ChangeIdentifier
        Private _Action As ChangeSynchronizationAction

        ' Properties.

        ''' <summary>
        ''' Gets the associated project.
        ''' </summary>
        Public ReadOnly Property Project As Project
            Get
                Return Me._Project
            End Get
        End Property
        ''' <summary>
        ''' Gets the change identifier.
        ''' </summary>
        Public ReadOnly Property Identifier As ChangeIdentifier
            Get
                Return Me._Identifier
            End Get
        End Property
        ''' <summary>
        ''' Gets the synchronization action.
        ''' </summary>
        Public ReadOnly Property Action As ChangeSynchronizationAction
            Get
                Return Me._Action
            End Get
        End Property

        ' Constructors.

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="project">The associated project.</param>
        ''' <param name="identifier">The change identifier.</param>
        ''' <param name="action">The synchronization action.</param>
        Public Sub New(ByVal project As Project, ByVal identifier As ChangeIdentifier, ByVal action As ChangeSynchronizationAction)
            ' Init properties.
            Me._Project = project
            ' All three values are stored as given, with no null checks. Having no setters, a work
            ' item keeps one project, identifier and action for its whole life.
            Me._Identifier = identifier
            Me._Action = action
        End Sub
    End Class
End Namespace
