' Presents every resource of one type held by a ResourceManager as a group node in an object tree,
' with Add, Add With Options and Renumber actions. The constructor subscribes to the manager's
' ResourceAdded event, fills child nodes from the existing resources, and then registers actions
' according to the platform's resource mode for the type. The add handlers only call
' AddResourceInfo; the new child node comes from OnResourceAdded, which filters by type and skips
' duplicates. Sorting is exposed through the Comparison property, which reads sort mode and order
' from the tree manager. Dispose detaches the event handler.
Option Explicit On
Option Strict On
Option Infer Off

Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Runtime

Namespace UIPlatforms.Common.Configuration.ObjectTree
   Public Class DisplayableResourceGroup
      Inherits DisplayableObjectGroup
      Implements IDisplayableObjectSortComparisonProvider
      Implements IDisposable

      Public Const AddActionName As String = "Add"
      Public Const AddActionText As String = "Add"
      Public Const AddMultipleActionName As String = "AddWithOptions"
      Public Const AddMultipleActionText As String = "Add With Options..."
      Private m_ResourceType As Type
      Private m_ResourceManager As ResourceManager
      Private m_SupportsAdd As Boolean = True
      Private m_SupportsAddMultiple As Boolean = True
      Private m_SupportsSetQuantity As Boolean = True
      Private m_SupportsRenumber As Boolean = True

      Public ReadOnly Property ResourceType As Type
         Get
            Return Me.m_ResourceType
         End Get
      End Property

      Public ReadOnly Property ResourceManager As ResourceManager
         Get
            Return Me.m_ResourceManager
         End Get
      End Property

      Public Property SupportsAdd As Boolean
         Get
            Return m_SupportsAdd
         End Get
         Set(value As Boolean)
            m_SupportsAdd = value
         End Set
      End Property

      ''' <summary>
      ''' The getter returns False whenever SupportsAdd is False, whatever this property's own flag
      ''' holds.
      ''' </summary>
      Public Property SupportsAddMultiple As Boolean
         Get
            Return SupportsAdd AndAlso Me.m_SupportsAddMultiple
         End Get
         Set(value As Boolean)
            Me.m_SupportsAddMultiple = value
         End Set
      End Property

      Public Property SupportsRenumber As Boolean
         Get
            Return Me.m_SupportsRenumber
         End Get
         Set(value As Boolean)
            Me.m_SupportsRenumber = value
         End Set
      End Property

      Public Sub New(parent As IDisplayableObject, displayName As String, resourceType As Type, resourceManager As ResourceManager)
         MyBase.New(parent, displayName)
         ' The manager keeps a reference to this group through this handler until Dispose removes
         ' it, so resources added later get a node here.
         AddHandler resourceManager.ResourceAdded, New ResourceManager.ResourceAddedEventHandler(AddressOf OnResourceAdded)
         Me.m_ResourceType = resourceType
         Me.m_ResourceManager = resourceManager
         ' Existing resources are added directly. The duplicate check in OnResourceAdded keeps a
         ' later event for one of them from creating a second node.
         For Each res As ResourceUsageInfo In resourceManager.GetResources(resourceType, True)
            AddResourceToDisplayableObjects(res)
         Next

         Dim resourceMode As ResourceMode = Me.ResourceManager.Project.DevicePlatform.GetResourceMode(Me.ResourceType)
         ' Both add actions appear only when the AddWithOptions bit is set. Their enable
         ' predicates read SupportsAdd and SupportsAddMultiple each time they are queried, so
         ' changing those flags later takes effect without rebuilding the actions.
         If (resourceMode And ResourceMode.AddWithOptions) = ResourceMode.AddWithOptions Then
            Actions.Add(New DisplayableObjectAction(AddActionName, AddActionText, GplApplication.GetApplicationImage("Plus"), AddressOf OnAddResources, Function(action As DisplayableObjectAction, obj As IDisplayableObject) SupportsAdd) With {.Shortcut = Shortcut.Ins})
            Me.Actions.Add(New DisplayableObjectAction(AddMultipleActionName, AddMultipleActionText, GplApplication.GetApplicationImage("AddMultiple"), AddressOf OnAddMultipleResources, Function(action As DisplayableObjectAction, obj As IDisplayableObject) SupportsAddMultiple) With {.Shortcut = Shortcut.ShiftIns})
         End If
         ' Renumber is offered when either the SingleResource or the MultipleResources bit is set.
         If (resourceMode And (ResourceMode.SingleResource Or ResourceMode.MultipleResources)) > ResourceMode.None Then
            Me.Actions.Add(New DisplayableObjectAction("Renumber", "Renumber...", GplApplication.GetApplicationImage("Renumber"), AddressOf OnRenumber, AddressOf OnQueryRenumber))
         End If
      End Sub

      Public Overridable Sub Dispose() Implements IDisposable.Dispose
         RemoveHandler Me.ResourceManager.ResourceAdded, AddressOf OnResourceAdded
      End Sub

      Protected Overridable Sub AddResourceToDisplayableObjects(resource As ResourceUsageInfo)
         ' The cast throws InvalidCastException for a resource that is not an
         ' AdvancedConfigurableResource.
         Dim displayableObj As DisplayableResource = CreateDisplayableResource(CType(resource, AdvancedConfigurableResource))
         Me.DisplayableObjects.Add(displayableObj)
      End Sub

      Protected Overridable Function CreateDisplayableResource(resource As AdvancedConfigurableResource) As DisplayableResource
         Return New DisplayableResource(Me, resource)
      End Function

      Private Sub OnAddResources(action As DisplayableObjectAction, obj As IDisplayableObject)
         ' Adding is refused when the type carries a DefaultResourceModeAttribute whose mode has
         ' the SingleResource bit and at least one resource of the type already exists.
         If (Me.ResourceType.IsDefined(GetType(DefaultResourceModeAttribute), True) AndAlso ResourceManager.GetResources(Me.ResourceType, True).Count > 0 AndAlso _
             ((CType(Me.ResourceType.GetCustomAttributes(GetType(DefaultResourceModeAttribute), True)(0), DefaultResourceModeAttribute).Mode And ResourceMode.SingleResource) > ResourceMode.None)) Then
            ' The error text names the resource by its Description attribute when there is one,
            ' and otherwise by the type name.
            If (Me.ResourceType.IsDefined(GetType(System.ComponentModel.DescriptionAttribute), True)) Then
               Dim attribute As System.ComponentModel.DescriptionAttribute = CType(Me.ResourceType.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), True)(0), System.ComponentModel.DescriptionAttribute)
               System.Windows.Forms.MessageBox.Show(String.Format("The resource '{0}' is single resource and multiple instance is not supported.", attribute.Description), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
               System.Windows.Forms.MessageBox.Show(String.Format("The resource '{0}' is single resource and multiple instance is not supported.", Me.ResourceType.Name), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Exit Sub
         End If
         ' The new resource takes the index returned by GetFirstResourceIndex.
         Dim index As Integer = Me.m_ResourceManager.GetFirstResourceIndex(Me.ResourceType, True)
         Dim resource As ResourceUsageInfo = Me.ResourceManager.Project.DevicePlatform.CreateResource(Me.ResourceType, index)
         Me.ResourceManager.AddResourceInfo(resource)
         ' Selecting the last child assumes that the ResourceAdded handler appended the new node
         ' while AddResourceInfo ran.
         Me.TreeManager.RequestSelection(Me.DisplayableObjects.Item(Me.DisplayableObjects.Count - 1))
      End Sub

      Private Sub OnAddMultipleResources(action As DisplayableObjectAction, obj As IDisplayableObject)
         Dim firstIndex As Integer = Me.m_ResourceManager.GetFirstResourceIndex(Me.ResourceType, True)
         Using dialog As New AddResourcesOptions
            dialog.QuantityToAdd = 1
            ' The dialog numbers are one-based, so a first free index of 0 is shown as start
            ' number 1.
            dialog.StartNumber = firstIndex + 1
            dialog.MaxStartNumber = Me.m_ResourceManager.Project.DevicePlatform.GetMaximumNumberOfResource(Me.ResourceType)
            If (dialog.ShowDialog() = DialogResult.OK) Then
               Try
                  ' While the batch update is active, CompareDisplayableObjects returns 0, so
                  ' sorting is suspended. The Finally block ends the batch even when an exception
                  ' escapes.
                  Me.TreeManager.NotifyBatchUpdateStarted(EventArgs.Empty)
                  ' The zero-based index range runs from StartNumber-1 to
                  ' StartNumber+QuantityToAdd-2. For example, start 3 with quantity 4 gives
                  ' indexes 2 to 5. Indexes already in use are skipped, so fewer than
                  ' QuantityToAdd resources may be created.
                  For index As Integer = (dialog.StartNumber - 1) To (dialog.StartNumber + dialog.QuantityToAdd - 2)
                     If Not Me.ResourceManager.IsResourceIndexUsed(Me.ResourceType, index, True) Then
                        Me.ResourceManager.AddResourceInfo(Me.ResourceManager.Project.DevicePlatform.CreateResource(Me.ResourceType, index))
                     End If
                  Next
               Catch e As ArgumentOutOfRangeException
                  ' Only ArgumentOutOfRangeException is caught here. Resources created before it
                  ' was thrown stay in the manager.
                  MessageBox.Show(e.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
               Finally
                  Me.TreeManager.NotifyBatchUpdateFinished(EventArgs.Empty)
               End Try

               ' The same half-open index range is used to find the children to select, so a
               ' resource that already existed in the range can be selected. The search runs over
               ' the children of obj, not of this group.
               Dim children As IEnumerable(Of IDisplayableObject) = obj.DisplayableObjects.Where(Function(item) TypeOf item Is DisplayableResource AndAlso CType(CType(item, DisplayableResource).Resource, ResourceUsageInfo).Index >= (dialog.StartNumber - 1) AndAlso CType(CType(item, DisplayableResource).Resource, ResourceUsageInfo).Index < (dialog.StartNumber + dialog.QuantityToAdd - 1))
               If Not children Is Nothing AndAlso children.Count > 0 Then
                  Me.TreeManager.RequestSelection(children.ElementAtOrDefault(0))
               End If
            End If
         End Using
      End Sub

      Protected Overridable Sub OnResourceAdded(sender As Object, e As ResourceEventArgs)
         Dim needAdd As Boolean
         ' For an abstract or interface type, any instance assignable to it is shown.
         If Me.ResourceType.IsAbstract OrElse Me.ResourceType.IsInterface Then
            needAdd = Me.ResourceType.IsInstanceOfType(e.Resource)
         Else
            ' For a concrete type, only an exact match with the platform's resolved surrogate type
            ' is shown, so instances of its subclasses are excluded.
            needAdd = (e.Resource.GetType() Is Platform.ResolveInheritedTypeSurrogate(e.Resource.DevicePlatform, Me.ResourceType))
         End If
         If needAdd Then
            ' The check compares by reference, so a resource that already has a node in this group
            ' is not added again.
            If Not Me.DisplayableObjects.OfType(Of DisplayableResource)().Any(Function(obj) obj.Resource Is e.Resource) Then
               AddResourceToDisplayableObjects(e.Resource)
            End If
         End If
      End Sub

#Region "IDisplayableObjectSortComparer Members"

      Protected Overridable Function CompareDisplayableObjects(obj1 As IDisplayableObject, obj2 As IDisplayableObject) As Integer

         ' The cast throws if the tree manager is not a DisplayableResourceManager.
         Dim sortMode As DisplayableResourceSortMode = CType(Me.TreeManager, DisplayableResourceManager).SortMode
         ' Returning 0 makes every pair compare as equal, which keeps the current order during a
         ' batch update or when sorting is off.
         If Me.TreeManager.InBatchUpdate OrElse sortMode = DisplayableResourceSortMode.None Then
            Return 0
         End If

         ' Every child being compared is assumed to be a DisplayableResource.
         Dim resource1 As AdvancedConfigurableResource = CType(obj1, DisplayableResource).Resource
         Dim resource2 As AdvancedConfigurableResource = CType(obj2, DisplayableResource).Resource


         ' The runtime type name is the primary key, so resources of different types form
         ' clusters. Index or display name breaks ties. For example, with ByIndex two resources of
         ' the same type with indexes 5 and 2 give a positive result, so 5 sorts after 2.
         ' Descending order negates that result.
         Dim result As Integer = Comparer.Default.Compare(resource1.GetType().Name, resource2.GetType().Name)
         If result = 0 Then
            If sortMode = DisplayableResourceSortMode.ByIndex Then
               result = Comparer.Default.Compare(CType(resource1, ResourceUsageInfo).Index, CType(resource2, ResourceUsageInfo).Index)
            ElseIf sortMode = DisplayableResourceSortMode.ByName Then
               result = Comparer.Default.Compare(obj1.DisplayName, obj2.DisplayName)
            End If
         End If

         If CType(Me.TreeManager, DisplayableResourceManager).SortOrder = SortOrder.Descending Then
            result = result * -1
         End If

         Return result
      End Function

      ''' <summary>
      ''' The property is private but still reachable through the
      ''' IDisplayableObjectSortComparisonProvider interface.
      ''' </summary>
      Private ReadOnly Property Comparison As Comparison(Of IDisplayableObject) Implements IDisplayableObjectSortComparisonProvider.Comparison
         Get
            Return AddressOf CompareDisplayableObjects
         End Get
      End Property
#End Region

      Private Sub OnRenumber(action As DisplayableObjectAction, obj As IDisplayableObject)
         ' Renumbering is delegated to the tree manager, with False passed as its second argument.
         CType(Me.TreeManager, DisplayableResourceManager).RenumberResources(obj, False)
      End Sub

      Private Function OnQueryRenumber(action As DisplayableObjectAction, obj As IDisplayableObject) As Boolean
         Dim resourceTreeManager As DisplayableResourceManager = TryCast(Me.TreeManager, DisplayableResourceManager)
         ' Renumber is unavailable when the tree manager is not a DisplayableResourceManager or a
         ' debug session is active.
         If resourceTreeManager Is Nothing OrElse resourceTreeManager.Application.DebugActive Then
            Return False
         End If
         ' Renumber is enabled only when the platform can be reached, SupportsRenumber is set, the
         ' group has at least one child, and the platform allows more than one resource of this
         ' type.
         If Me.ResourceManager?.Project?.DevicePlatform IsNot Nothing AndAlso Me.SupportsRenumber AndAlso DisplayableObjects.Count > 0 Then
            Return Me.ResourceManager.Project.DevicePlatform.GetMaximumNumberOfResource(Me.ResourceType) > 1
         End If
         Return False
      End Function
   End Class
End Namespace
