' Presents an AdvancedConfigurableResource as a node in a displayable object tree, with Delete,
' Renumber and Format actions, child nodes for related resources, change tracking and sorting of
' sibling nodes. Both constructors run InitializationResource, which subscribes to the resource's
' IndexChanged event and its manager's RenumberResourcesFinished event, registers the actions,
' builds child nodes and finally snapshots state through InitChanges. Index changes are only
' flagged as they occur and are reported to the tree manager once renumbering finishes. Saving and
' cancelling compare the current format against the InitChanges snapshot, and Dispose removes the
' two handlers added at construction.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks

Imports Braretix.Gpl.UI.UIPlatforms.Formats

Imports Braretix.Network.Win.ObjectTree

Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.Common.Configuration.ObjectTree

  Public Class DisplayableResource
    Inherits PropertyContainerDisplayableObject
    Implements IDisplayableResource, IDisplayableObjectSortComparisonProvider, IRemovableObject, ISummarizedObjectIdentification

    ''' <summary>
    ''' Backs SupportsRemove; it is False by default, so the Delete action stays unavailable until a
    ''' caller sets it.
    ''' </summary>
    Private m_SupportsDelete As Boolean

    Public Property SupportsRemove() As Boolean Implements IRemovableObject.SupportsRemove
      Get
        Return Me.m_SupportsDelete

      End Get
      Set(value As Boolean)
        Me.m_SupportsDelete = value

      End Set
    End Property

    Private m_SupportsChangeFormat As Boolean

    Public Property SupportsChangeFormat() As Boolean
      Get
        Return Me.m_SupportsChangeFormat

      End Get
      Set(value As Boolean)
        Me.m_SupportsChangeFormat = value

      End Set
    End Property

    Private m_SupportsImportExport As Boolean

    Public Property SupportsImportExport() As Boolean
      Get
        Return Me.m_SupportsImportExport

      End Get
      Set(value As Boolean)
        Me.m_SupportsImportExport = value

      End Set
    End Property

    ''' <summary>
    ''' Format reference captured by InitChanges; HasChanged compares against it by reference and
    ''' InternalCancelChanges puts it back.
    ''' </summary>
    Private m_InitResourceFormat As PortFormat

    Public Overridable ReadOnly Property Resource() As AdvancedConfigurableResource Implements IDisplayableResource.Resource
      Get
        ' DirectCast yields Nothing when Container is Nothing but throws when Container holds any
        ' other type, so the Nothing checks in this class cover only the first case.
        Return DirectCast(Me.Container, AdvancedConfigurableResource)

      End Get
    End Property

    ''' <summary>
    ''' Read only inside InitializationResource, which runs from the constructor, so changing it
    ''' afterwards does not add or remove child nodes unless InitializationResource runs again.
    ''' </summary>
    Private m_SupportsSubObjects As Boolean = True

    Public Property SupportsSubObjects() As Boolean
      Get
        Return Me.m_SupportsSubObjects

      End Get
      Set(value As Boolean)
        Me.m_SupportsSubObjects = value

      End Set
    End Property

    Public ReadOnly Property SummarizedObjectIdentification() As String Implements ISummarizedObjectIdentification.SummarizedObjectIdentification
      Get
        Return Me.Resource.SummarizedObjectIdentification

      End Get
    End Property

    Public Overridable ReadOnly Property CanRenumber() As Boolean
      Get
        ' Every CType of TreeManager in this class throws if the manager is another type; this
        ' property uses TryCast and just reports False instead.
        Dim resourceManager As DisplayableResourceManager = TryCast(Me.TreeManager, DisplayableResourceManager)

        If resourceManager Is Nothing OrElse resourceManager.Application.DebugActive Then Return False

        Dim configResource As AdvancedConfigurableResource = Me.Resource

        If configResource Is Nothing OrElse configResource.ResourceManager Is Nothing Then Return False

        ' Masks the platform's mode for this resource type with the Renumberable flag; when the
        ' flag is absent the And gives 0, and renumbering is refused before the resource itself is
        ' asked.
        If (configResource.ResourceManager.Project.DevicePlatform.GetResourceMode(configResource.GetType()) And ResourceMode.Renumberable) <= 0 Then Return False

        Return configResource.CanBeRenumbered()

      End Get
    End Property

    Public Overridable ReadOnly Property CanSwapConfiguration() As Boolean
      Get
        If Me.Resource Is Nothing Then Return False

        Return Me.Resource.CanBeSwapped()

      End Get
    End Property

    Public Sub New(parent As IDisplayableObject, resource As AdvancedConfigurableResource)
      MyBase.New(parent, resource, True)

      Me.InitializationResource()

    End Sub

    Public Sub New(parent As IDisplayableObject, container As IObjectPropertyContainer)
      MyBase.New(parent, container, True)

      Me.InitializationResource()

    End Sub

    ''' <summary>
    ''' Order matters: actions and children are set up before InitChanges, so the snapshot is taken
    ''' from the node's finished state, recursively.
    ''' </summary>
    Protected Sub InitializationResource()
      If Me.Resource Is Nothing Then Return

      AddHandler Me.Resource.IndexChanged, AddressOf OnResourceIndexChanged

      If Me.Resource.ResourceManager IsNot Nothing Then
        AddHandler Me.Resource.ResourceManager.RenumberResourcesFinished, AddressOf OnRenumberResourcesFinished
      End If

      SetupDisplayableResource()

      If Me.SupportsSubObjects Then

        AddResourceRelationToDisplayableObjects()

      End If

      Me.InitChanges(True)

    End Sub

    ''' <summary>
    ''' Set by OnResourceIndexChanged and cleared by OnRenumberResourcesFinished, so a node notifies
    ''' the tree once per finished renumbering and only if its own index moved.
    ''' </summary>
    Private m_ResourceIndexChanged As Boolean

    Private Sub OnRenumberResourcesFinished(sender As Object, e As ResourcesRenumberedEventArgs)
      ' Every node of this manager receives the finished event; nodes whose index did not change
      ' return here without notifying.
      If Me.m_ResourceIndexChanged = False Then Return

      Me.m_ResourceIndexChanged = False

      Me.TreeManager.NotifyObjectChanged(Me)

    End Sub

    Private Sub OnResourceIndexChanged(sender As Object, e As ResourceIndexChangeEventArgs)
      Me.m_ResourceIndexChanged = True

    End Sub

    ''' <summary>
    ''' True as soon as any relation targeting this resource is an ownership relation; False when
    ''' there are none.
    ''' </summary>
    Private Function IsModuleOwnershipResource() As Boolean
      For Each relation As ResourceRelationship In Me.Resource.ResourceManager.GetRelationsAsTarget(Me.Resource)
        If relation.IsOwnershipRelation() = False Then Continue For

        Return True
      Next

      Return False

    End Function

    Protected Overridable Sub SetupDisplayableResource()

      ' The last lambda of each action reads the current property value each time it runs, so
      ' later changes to SupportsRemove, CanRenumber or SupportsChangeFormat take effect without
      ' re-registering the action.
      Me.Actions.Add(New DisplayableObjectAction("Delete", "Delete", GplApplication.GetApplicationImage("Delete"), Sub(action, obj) Me.OnDeleteResource(action, obj), Function(action, obj) Me.SupportsRemove = True))

      Me.Actions.Add(New DisplayableObjectAction("Renumber", "Renumber...", GplApplication.GetApplicationImage("Renumber"), Sub(action, obj) Me.OnChangeResourceIndex(action, obj), Function(action, obj) Me.CanRenumber))

      Me.Actions.Add(New DisplayableObjectAction("ChangeResourceFormat", "Format...", GplApplication.GetApplicationImage("Format"), Sub(action, obj) Me.OnChangeResourceFormat(action, obj), Function(action, obj) Me.SupportsChangeFormat))

    End Sub

    ''' <summary>
    ''' Only relations of a type other than None whose target is an AdvancedConfigurableResource
    ''' become child nodes, added in the order GetRelationsAsSource returns them.
    ''' </summary>
    Public Overridable Sub AddResourceRelationToDisplayableObjects()

      For Each relation As ResourceRelationship In Me.Resource.GetRelationsAsSource()

        If relation.Type = ResourceRelationshipType.None Then Continue For

        Dim advancedConfigurable As AdvancedConfigurableResource = TryCast(relation.ToResource, AdvancedConfigurableResource)

        If advancedConfigurable Is Nothing Then Continue For

        ' The TryCast above guarantees the DirectCast in AddResourceToDisplayableObjects succeeds.
        Me.AddResourceToDisplayableObjects(relation.ToResource)

      Next

    End Sub

    Protected Sub AddResourceToDisplayableObjects(resource As ResourceUsageInfo)
      Me.DisplayableObjects.Add(Me.CreateDisplayableResource(DirectCast(resource, AdvancedConfigurableResource)))

    End Sub

    ''' <summary>
    ''' Override point so subclasses can create their own node type for child resources.
    ''' </summary>
    Protected Overridable Function CreateDisplayableResource(resource As AdvancedConfigurableResource) As DisplayableResource
      Return New DisplayableResource(Me, resource)

    End Function

    Private Sub OnDeleteResource(action As DisplayableObjectAction, obj As IDisplayableObject)
      Me.Remove(True)

    End Sub

    Private Sub OnChangeResourceIndex(action As DisplayableObjectAction, obj As IDisplayableObject)
      ' Passes obj, the node the action was invoked on, to the manager's renumbering.
      CType(Me.TreeManager, DisplayableResourceManager).RenumberResources(obj, False)
    End Sub

    ''' <summary>
    ''' Removes the blocks using the resource and then the resource itself, after an optional
    ''' confirmation, then moves selection to the former parent.
    ''' </summary>
    Private Sub Remove(allowedToAskConfirmation As Boolean) Implements IRemovableObject.Remove
      If Me.Resource Is Nothing OrElse Me.Resource.ResourceManager Is Nothing Then Return

      Dim blocksToRemove As List(Of Block) = Me.Resource.GetUsers(Of Block)(True)

      ' Default answer when no prompt is shown: with 2 using blocks and the debugger active, the
      ' result is No and nothing is deleted; with the debugger inactive it is Yes, and the blocks
      ' go without asking.
      Dim result As DialogResult = If(Me.Resource.DevicePlatform.Debugger.Active AndAlso blocksToRemove.Count > 0, DialogResult.No, DialogResult.Yes)

      If allowedToAskConfirmation AndAlso blocksToRemove.Count > 0 Then
        If Me.Resource.DevicePlatform.Debugger.Active Then
          ' An OK-only box returns OK, which is not Yes, so the method stops after informing the
          ' user.
          result = MessageBox.Show("Can't delete used resource while debugging is active.", ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
          ' The suffix makes 1 user read "1 block" and 3 read "3 blocks"; {3} inserts line breaks.
          result = MessageBox.Show(String.Format("The resource ""{0}"" is used by {1} block{2} in the project.{3}Deleting the resource will also delete the blocks that are using it.{3}{3}Do you want to continue?", Me.Resource.Name, blocksToRemove.Count, If(blocksToRemove.Count > 1, "s", ""), Environment.NewLine), ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        End If
      End If

      If result <> DialogResult.Yes Then Return

      ' Parent is read before anything is deleted so selection can move there afterwards.
      Dim parentObject As IDisplayableObject = Me.Parent

      For Each blockToRemove As Shape In blocksToRemove
        blockToRemove.Remove()
      Next

      Me.Resource.Delete()

      Me.TreeManager.RequestSelection(parentObject)

    End Sub

    Protected Overridable Sub OnChangeResourceFormat(action As DisplayableObjectAction, obj As IDisplayableObject)
      Using formatEditor As New FormatCreator

        ' Any non-OK close leaves the resource untouched; OK with no format clears the resource's
        ' format.
        formatEditor.Text = Me.Resource.Name & " " & "Format Editor"

        formatEditor.Application = CType(Me.TreeManager, DisplayableResourceManager).Application
        formatEditor.Format = Me.Resource.ResourceFormat

        formatEditor.ShowDialog()

        If formatEditor.DialogResult <> DialogResult.OK Then Return

        If formatEditor.Format IsNot Nothing Then
          ' The clone goes to the resource while the editor's own instance is added to the recent
          ' formats list.
          Me.Resource.ResourceFormat = formatEditor.Format.Clone()

          formatEditor.RecentFormatHelper.AddToRecentFormats(formatEditor.Format)
        Else
          Me.Resource.ResourceFormat = Nothing
        End If

      End Using

    End Sub


    Protected Sub OnImportResource(action As DisplayableObjectAction, obj As IDisplayableObject)

    End Sub

    Protected Sub OnExportResource(action As DisplayableObjectAction, obj As IDisplayableObject)

    End Sub

    ''' <summary>
    ''' Runs the base snapshot first, then records the format that HasChanged and
    ''' InternalCancelChanges rely on.
    ''' </summary>
    Public Overrides Sub InitChanges(recursive As Boolean)
      MyBase.InitChanges(recursive)

      Me.m_InitResourceFormat = Me.Resource.ResourceFormat

    End Sub

    Public Overridable Function HasChanged() As Boolean

      If Me.Resource.HasChanged() Then Return True

      ' Compared by reference, so any assignment of a different format object counts as a change,
      ' even one with equal settings.
      If Me.Resource.ResourceFormat IsNot Me.m_InitResourceFormat Then Return True

      Return False

    End Function

    Protected Overrides Sub InternalSaveChanges()
      ' ForceDeviceConfiguration alone can trigger device configuration; a detected change
      ' additionally notifies the project, saves the resource and forces it.
      Dim configureDeviceNeeded As Boolean = Me.Resource.ForceDeviceConfiguration

      If Me.HasChanged() Then
        CType(Me.TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.NotifyProjectChanged()

        Me.Resource.Save()

        configureDeviceNeeded = True
      End If

      If configureDeviceNeeded Then
        Me.Resource.ConfigureDeviceAsync(Me.Resource.DevicePlatform)
      End If

    End Sub

    ''' <summary>
    ''' The resource's own Cancel runs only when it reports changes, but the format is restored to
    ''' the snapshot every time.
    ''' </summary>
    Protected Overrides Sub InternalCancelChanges()
      If Me.Resource.HasChanged() Then
        Me.Resource.Cancel()
      End If

      Me.Resource.ResourceFormat = Me.m_InitResourceFormat

    End Sub

    Private ReadOnly Property Comparison As Comparison(Of IDisplayableObject) Implements IDisplayableObjectSortComparisonProvider.Comparison
      Get
        Return AddressOf Me.CompareDisplayableObjects
      End Get
    End Property

    ''' <summary>
    ''' Objects that are not both DisplayableResource nodes compare equal; while the tree is in a
    ''' batch update or sort mode is None all pairs compare equal.
    ''' </summary>
    Protected Overridable Function CompareDisplayableObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer

      Dim resource1 As DisplayableResource = TryCast(obj1, DisplayableResource)
      Dim resource2 As DisplayableResource = TryCast(obj2, DisplayableResource)

      If resource1 Is Nothing OrElse resource2 Is Nothing Then Return 0

      Dim sortMode As DisplayableResourceSortMode = CType(Me.TreeManager, DisplayableResourceManager).SortMode

      If Me.TreeManager.InBatchUpdate OrElse sortMode = DisplayableResourceSortMode.None Then Return 0


      Dim r1 As AdvancedConfigurableResource = resource1.Resource
      Dim r2 As AdvancedConfigurableResource = resource2.Resource

      ' Groups nodes by resource type name first (culture-aware string comparison), then by index
      ' or display name inside a group.
      Dim result As Integer = Comparer.Default.Compare(r1.GetType().Name, r2.GetType().Name)

      If result = 0 Then
        If sortMode = DisplayableResourceSortMode.ByIndex Then
          result = Comparer.Default.Compare(r1.Index, r2.Index)
        ElseIf sortMode = DisplayableResourceSortMode.ByName Then
          result = Comparer.Default.Compare(resource1.DisplayName, resource2.DisplayName)
        End If
      End If

      ' Descending order negates the result: same-type resources with indexes 3 and 7 compare
      ' negative ByIndex, become positive, and 7 sorts first.
      If CType(Me.TreeManager, DisplayableResourceManager).SortOrder = System.Windows.Forms.SortOrder.Descending Then
        result *= -1
      End If

      Return result

    End Function

    ''' <summary>
    ''' Resource validation is skipped when the resource has no device platform; otherwise it runs
    ''' within a validation scope built from the tree manager and the resource.
    ''' </summary>
    Public Overrides Sub Validate()
      MyBase.Validate()

      If Me.Resource.DevicePlatform Is Nothing Then
        Return
      End If

      Network.Win.ObjectValidationScope.ValidateFomContext(Me.TreeManager, Me.Resource, Sub() Me.Resource.ValidateConfiguration(Me.Resource.DevicePlatform))

    End Sub

    Protected Overrides Function InternalGetImage() As Image
      Return Me.Resource.GetImage()
    End Function

    Public Overrides Sub Dispose()
      ' Mirrors the subscriptions in InitializationResource, including the check that a resource
      ' manager exists.
      If Me.Resource IsNot Nothing Then

        RemoveHandler Me.Resource.IndexChanged, AddressOf OnResourceIndexChanged

        If Me.Resource.ResourceManager IsNot Nothing Then
          RemoveHandler Me.Resource.ResourceManager.RenumberResourcesFinished, AddressOf OnRenumberResourcesFinished
        End If

      End If

      MyBase.Dispose()
    End Sub

  End Class
End Namespace
