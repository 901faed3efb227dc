' Records which resources change index while the given ResourceManager renumbers, and builds an
' old-to-new index map for each resource type. The constructor subscribes to the manager's start
' and finish events. The start handler listens to index changes only for the length of one
' renumbering pass. The finish handler stops listening and folds that pass's changes into the
' mappings, which keep growing across passes. Callers read the old (source) or new (destination)
' indexes per type, and ResetRenumberingInfos discards everything gathered so far.
Imports Braretix.Gpl.Info.Controllers.Automation
Imports Braretix.Gpl.Info.Hardware

Namespace Configuration
    Public Class ResourceRenumberMonitor

#Region " PROPERTIES "
        ''' <summary>
        ''' Mappings gathered over every finished pass, keyed by the runtime type of the resource;
        ''' they are kept until ResetRenumberingInfos clears them.
        ''' </summary>
        Private m_RenumberingResourceMappings As Dictionary(Of Type, RenumberMapping) = New Dictionary(Of Type, RenumberMapping)()
        Public ReadOnly Property RenumberingResourceMappings As Dictionary(Of Type, RenumberMapping)
            Get
                Return m_RenumberingResourceMappings
            End Get

        End Property

        Private m_ResourceManager As ResourceManager
        Public ReadOnly Property ResourceManager As ResourceManager
            Get
                Return m_ResourceManager
            End Get

        End Property

#End Region

#Region " CONSTRUCTOR "
        ''' <summary>
        ''' The handlers are attached at once, so the manager must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal manager As ResourceManager)
            Me.m_ResourceManager = manager
            AddHandler manager.RenumberResourcesStarted, AddressOf OnRenumberResourcesStarted
            AddHandler manager.RenumberResourcesFinished, AddressOf OnRenumberResourcesFinished
        End Sub
#End Region

#Region " PROTECTED METHODES"
        ''' <summary>
        ''' Per-pass buffer that maps each changed resource to the index it had before its first
        ''' change in the current pass.
        ''' </summary>
        Private m_IndexChangedResources As Dictionary(Of ResourceUsageInfo, Integer) = New Dictionary(Of ResourceUsageInfo, Integer)()
        ''' <summary>
        ''' Runs after a pass has finished, so info.Index() gives each resource's final index.
        ''' Changes are first grouped into new mappings per type, then merged into the accumulated
        ''' mappings.
        ''' </summary>
        Private Sub UpdateMappingsInfos()
            Dim indexChangedResourceMappings As Dictionary(Of Type, RenumberMapping) = New Dictionary(Of Type, RenumberMapping)()

            For Each indexChangedResource As KeyValuePair(Of ResourceUsageInfo, Integer) In m_IndexChangedResources
                Dim info As ResourceUsageInfo = indexChangedResource.Key
                ' The runtime type is used, so each concrete resource class gets its own mapping.
                Dim type As Type = info.GetType()

                If Not indexChangedResourceMappings.ContainsKey(type) Then
                    indexChangedResourceMappings(type) = New RenumberMapping(type)
                End If

                ' Example: a resource moved 3 to 5 to 7 within one pass. The buffer kept 3 and
                ' Index() now returns 7, so the entry is 3 to 7.
                indexChangedResourceMappings(type).Mapping(indexChangedResource.Value) = info.Index()
            Next
            ' Emptied so that the next pass starts with no leftover old indexes.
            m_IndexChangedResources.Clear()

            For Each indexChangedResourceMapping As KeyValuePair(Of Type, RenumberMapping) In indexChangedResourceMappings
                ' A type not seen before takes this pass's mapping object as it is; for a known
                ' type the combining is left to MergeMapping.
                If Not m_RenumberingResourceMappings.ContainsKey(indexChangedResourceMapping.Key) Then
                    m_RenumberingResourceMappings(indexChangedResourceMapping.Key) = indexChangedResourceMapping.Value
                Else
                    m_RenumberingResourceMappings(indexChangedResourceMapping.Key).MergeMapping(indexChangedResourceMapping.Value.Mapping)
                End If
            Next
        End Sub
#End Region

#Region " EVENT HANDLER"
        Private Sub OnRenumberResourcesStarted(ByVal sender As Object, ByVal e As EventArgs)
            ' Attached only for the duration of a pass, so index changes made outside renumbering
            ' are not recorded.
            AddHandler Me.ResourceManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
        End Sub

        Private Sub OnResourceIndexChanged(ByVal sender As Object, ByVal e As ResourceIndexChangeEventArgs)
            ' Only the first change is kept, so a resource moved several times keeps its index
            ' from before the pass.
            If Not m_IndexChangedResources.ContainsKey(e.Resource) Then
                Me.m_IndexChangedResources(e.Resource) = e.OldIndex
            End If
        End Sub
        Private Sub OnRenumberResourcesFinished(ByVal sender As Object, ByVal e As ResourcesRenumberedEventArgs)
            ' Detached before processing, so no change events arrive while the buffer is read and
            ' cleared.
            RemoveHandler Me.ResourceManager.ResourceIndexChanged, AddressOf OnResourceIndexChanged
            UpdateMappingsInfos()
        End Sub

#End Region

#Region " PUBLIC METHODES"

        ''' <summary>
        ''' Returns the new indexes per type, taken from the mapping values and copied into fresh
        ''' lists, so callers can change them without touching the stored mappings.
        ''' </summary>
        Public Function GetRenumebringDestinationResourceTypesAndIndexes() As Dictionary(Of Type, List(Of Integer))
            Dim renumberingResourceTypesAndIndexes As Dictionary(Of Type, List(Of Integer)) = New Dictionary(Of Type, List(Of Integer))()

            For Each renumberingResourceMapping As KeyValuePair(Of Type, RenumberMapping) In m_RenumberingResourceMappings
                renumberingResourceTypesAndIndexes(renumberingResourceMapping.Key) = New List(Of Integer)(renumberingResourceMapping.Value.Mapping.Values.ToArray())
            Next

            Return renumberingResourceTypesAndIndexes
        End Function

        ''' <summary>
        ''' Returns the old indexes per type, taken from the mapping keys and copied the same way.
        ''' </summary>
        Public Function GetRenumberingSourceResourceTypesAndIndexes() As Dictionary(Of Type, List(Of Integer))
            Dim renumberingResourceTypesAndIndexes As Dictionary(Of Type, List(Of Integer)) = New Dictionary(Of Type, List(Of Integer))()

            For Each renumberingResourceMapping As KeyValuePair(Of Type, RenumberMapping) In m_RenumberingResourceMappings
                renumberingResourceTypesAndIndexes(renumberingResourceMapping.Key) = New List(Of Integer)(renumberingResourceMapping.Value.Mapping.Keys.ToArray())
            Next

            Return renumberingResourceTypesAndIndexes
        End Function

        ''' <summary>
        ''' Only the accumulated mappings are cleared; the per-pass buffer is already empty after
        ''' each finished pass.
        ''' </summary>
        Public Sub ResetRenumberingInfos()
            m_RenumberingResourceMappings.Clear()
        End Sub

#End Region

    End Class
End Namespace
