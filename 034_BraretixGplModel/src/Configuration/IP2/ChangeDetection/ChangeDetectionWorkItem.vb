Imports Braretix.Shared.Workers
Imports Braretix.Shared.Collections

Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Base for detection work items. Results are exposed through IChangeDetectionResultProducer.
    ''' </summary>
    Public MustInherit Class ChangeDetectionWorkItem
        Inherits WorkItem
        Implements IChangeDetectionResultProducer

        ' Property fields.
        Private _Project As Project
        ''' <summary>
        ''' Results with a null Change are kept too, so consumers also see identifiers that yielded
        ''' no change. Set while the collection is empty, so no purge runs.
        ''' </summary>
        Private _Results As New ChangeDetectionResultCollection() With {.KeepItemsWithoutChanges = True}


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
        ''' Gets the detection results (eventually returns items without any change).
        ''' </summary>
        Public ReadOnly Property Results As ChangeDetectionResultCollection Implements IChangeDetectionResultProducer.Results
            Get
                ' Always the same instance. Setting KeepItemsWithoutChanges to False on it removes
                ' the null-change results at once.
                Return Me._Results
            End Get
        End Property


        ' Constructors.

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="project">The project on which change detection is performed.</param>
        Public Sub New(ByVal project As Project)
            ' Init properties.
            Me._Project = project
        End Sub
    End Class
End Namespace
