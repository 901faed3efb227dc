' Holds an IP project identifier together with one group of per-resource entries, the group named
' "Resource". Both constructors register that group in the inherited Groups collection, and the
' store counts as empty when either the identifier or the entry list is missing.
Namespace Configuration.IP

    Public Class IPControllerSpecificDataStore
        Inherits ControllerSpecificDataStore

#Region "Properties"

        Public Property ProjectIdentifier As String


        Private _ResourcesGroup As New ControllerSpecificDataStoreGroup(Of IPControllerSpecificDataStoreResourceEntry)("Resource")

        Public ReadOnly Property ResourcesGroup As ControllerSpecificDataStoreGroup(Of IPControllerSpecificDataStoreResourceEntry)
            Get
                Return _ResourcesGroup
            End Get
        End Property

#End Region

#Region "Accessors"

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return String.IsNullOrEmpty(ProjectIdentifier) OrElse ResourcesGroup.Entries.Count = 0
            End Get
        End Property

        Public ReadOnly Property ContainsSpecificData As Boolean
            Get
                ' True as soon as one property of any entry is flagged specific; false when there
                ' are no entries at all.
                Return ResourcesGroup.Entries.Any(Function(e) e.Properties.Any(Function(p) p.IsSpecific))
            End Get
        End Property

#End Region

#Region "Methods"

        Public Sub New()
            Groups.Add(ResourcesGroup)
        End Sub

        Public Sub New(projectIdentifier As String)
            Me.New()

            Me.ProjectIdentifier = projectIdentifier
        End Sub

#End Region

    End Class

End Namespace
