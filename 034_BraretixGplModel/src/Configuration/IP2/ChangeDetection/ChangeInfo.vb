Namespace Configuration.IP2.ChangeDetection
    ''' <summary>
    ''' Holds information about a change.
    ''' </summary>
    Public Class ChangeInfo
        ' Available synchronization actions for that change.
        Private m_Actions As HashSet(Of ChangeSynchronizationAction)

        ' Property fields.
        Private _Description As String
        Private _Details As New ChangeDetailCollection

        ' Properties.
        ''' <summary>
        ''' Gets the synchronization actions available for this change.
        ''' </summary>
        Public ReadOnly Property Actions As IEnumerable(Of ChangeSynchronizationAction)
            Get
                Return m_Actions
            End Get
        End Property
        ''' <summary>
        ''' Short description of the change.
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                Return _Description
            End Get
        End Property
        ''' <summary>
        ''' All the change details.
        ''' </summary>
        Public ReadOnly Property Details As ChangeDetailCollection
            Get
                Return _Details
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="description">A short description of the change.</param>
        Public Sub New(ByVal description As String)
            Me.New(description, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="description">A short description of the change.</param>
        ''' <param name="actions">The synchronization actions associated with the change.</param>
        Public Sub New(ByVal description As String, ByVal actions As IEnumerable(Of ChangeSynchronizationAction))
            Me.New(description, Nothing, actions)
        End Sub

        ''' <summary>
        ''' Creates a new instance.
        ''' </summary>
        ''' <param name="description">A short description of the change.</param>
        ''' <param name="details">The change details.</param>
        ''' <param name="actions">The synchronization actions associated with the change.</param>
        Public Sub New(ByVal description As String, _
                       ByVal details As IEnumerable(Of ChangeDetail), _
                       ByVal actions As IEnumerable(Of ChangeSynchronizationAction))
            ' Init fields.
            _Description = description
            ' A null details list leaves the collection empty, so Details is never Nothing.
            If details IsNot Nothing Then Me.Details.AddRange(details)
            If actions IsNot Nothing Then
                ' The HashSet drops repeated actions, so each action appears at most once in
                ' Actions.
                Me.m_Actions = New HashSet(Of ChangeSynchronizationAction)(actions)
            Else
                ' A null actions argument gives an empty set, so Actions never returns Nothing.
                Me.m_Actions = New HashSet(Of ChangeSynchronizationAction)
            End If
        End Sub

        ''' <summary>
        ''' Builds one ChangeInfo from several. Details are appended in the order of the items.
        ''' Actions are de-duplicated by the new instance's HashSet. An empty collection yields a
        ''' ChangeInfo with no details and no actions. A null collection or a null element throws
        ''' when it is enumerated or read.
        ''' </summary>
        Public Shared Function Merge(ByVal description As String, _
                                     ByVal infoCollection As IEnumerable(Of ChangeInfo)) As ChangeInfo
            ' Create helper variables.
            Dim allDetails As New List(Of ChangeDetail)
            Dim allActions As New List(Of ChangeSynchronizationAction)

            ' Merge all given items.
            For Each ci In infoCollection
                allDetails.AddRange(ci.Details)
                ' Repeated actions from different items are collapsed only when the constructor
                ' builds the set.
                allActions.AddRange(ci.Actions)
            Next

            Return New ChangeInfo(description, allDetails, allActions)
        End Function

    End Class
End Namespace
