' Acts as the root of a tree of displayable objects and as the link between those objects and the
' control that displays them. Top-level objects live in a PowerList whose insert and remove events
' become ObjectAdded and ObjectRemoved. Objects deeper in the tree report through the public
' Notify methods, which pass into overridable On methods that raise the public events.
' Batch-update and cancellation flags let the displayer group its refreshes, and CancelChanges
' wraps a recursive cancel in a single batch. Removed objects and their subtrees are disposed
' after the removal event, and the manager also answers IServiceProvider requests from services
' registered with AddService.
Imports System.ComponentModel.Design
Imports Braretix.Shared.Collections
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties

Namespace ObjectTree
''' <summary>
''' The manager is itself an IDisplayableObject and the root node: its TreeManager is itself and its
''' Parent is Nothing, so any walk up the Parent chain stops here.
''' </summary>
Public MustInherit Class DisplayableObjectTreeManager
  Implements IDisplayableObject
  Implements IDisposable
  Implements IServiceProvider

#Region " CTOR / DTOR "

  ''' <summary>
  ''' Field initializers have already created m_DisplayableObjects when this body runs, so its
  ''' events can be hooked. From then on each insert on DisplayableObjects raises ObjectAdded, and
  ''' each removal raises ObjectRemoved and disposes the removed subtree.
  ''' </summary>
  Public Sub New()
    AddHandler m_DisplayableObjects.Inserted, AddressOf OnChildObjectInserted
    AddHandler m_DisplayableObjects.Removed, AddressOf OnChildObjectRemoved
  End Sub

  ''' <summary>
  ''' Unhooks the list events first, so later changes to the list no longer raise events or dispose
  ''' objects. It then disposes every object in the tree. The list itself is not cleared.
  ''' </summary>
  Public Overridable Sub Dispose() Implements System.IDisposable.Dispose
    RemoveHandler m_DisplayableObjects.Inserted, AddressOf OnChildObjectInserted
    RemoveHandler m_DisplayableObjects.Removed, AddressOf OnChildObjectRemoved
    DisposeObjectList(DisplayableObjects)
  End Sub

  ''' <summary>
  ''' Walks the tree depth first and disposes each object before its own children, which is the
  ''' reverse of the order DisposeObject uses. An object that is not IDisposable is skipped, but its
  ''' children are still visited.
  ''' </summary>
  Private Sub DisposeObjectList(ByVal objects As PowerList(Of IDisplayableObject))
    For Each obj As IDisplayableObject In objects
      If TypeOf obj Is IDisposable Then
        CType(obj, IDisposable).Dispose()
      End If
      DisposeObjectList(obj.DisplayableObjects)
    Next
  End Sub

#End Region

#Region " Object Tree Manager "

  ''' <summary>
  ''' Holds the top-level objects only. Adding or removing here raises the manager's events through
  ''' the handlers hooked in the constructor.
  ''' </summary>
  Public ReadOnly Property DisplayableObjects() As PowerList(Of IDisplayableObject) Implements IDisplayableObject.DisplayableObjects
    Get
      Return m_DisplayableObjects
    End Get
  End Property

  Public ReadOnly Property Actions() As DisplayableObjectActionCollection Implements IDisplayableObject.Actions
    Get
      Return m_Actions
    End Get
  End Property

  Public Overridable ReadOnly Property DisplayName() As String Implements IDisplayableObject.DisplayName
    Get
      Return "Tree Manager"
    End Get
  End Property

  Public Overridable Property Image() As System.Drawing.Image Implements IDisplayableObject.Image
    Get
      Return m_Image
    End Get
    Set(ByVal value As System.Drawing.Image)
      m_Image = value
    End Set
  End Property

#Region " Selection "
  Public Overridable Property AllowMultipleSelection() As Boolean
    Get
      Return m_AllowMultipleSelection
    End Get
    Set(ByVal value As Boolean)
      m_AllowMultipleSelection = value
    End Set
  End Property

  ''' <summary>
  ''' The manager does not fill this list itself in this class; whoever holds the returned reference
  ''' changes it in place.
  ''' </summary>
  Public Overridable ReadOnly Property SelectedObjects() As List(Of IDisplayableObject)
    Get
      Return m_SelectedObjects
    End Get
  End Property
#End Region

#Region " Batch Changes (Ex: Multiple object selection) "

  ''' <summary>
  ''' True between OnBatchUpdateStarted and OnBatchUpdateFinished. BatchUpdateStarted handlers run
  ''' before the flag is set and BatchUpdateFinished handlers run after it is cleared, so both see
  ''' False.
  ''' </summary>
  Public ReadOnly Property InBatchUpdate() As Boolean
    Get
      Return m_InBatchUpdate
    End Get
  End Property

  ''' <summary>
  ''' True only during the outermost CancelChanges call, from just before ChangesCancellationStarted
  ''' until after ChangesCancellationFinished.
  ''' </summary>
  Public ReadOnly Property CancellingChanges() As Boolean
    Get
      Return m_CancellingChanges
    End Get
  End Property

#End Region

#Region " Synchronization "
  ''' <summary>
  ''' The control displaying the tree; changes made on another thread are passed to it with BeginInvoke.
  ''' </summary>
  Public Property SynchronizationObject() As System.Windows.Forms.Control
#End Region

#Region " Persistent store "
  Public ReadOnly Property PersistentStateStore() As ObjectStateStore
    Get
      Return m_PersistentStateStore
    End Get
  End Property
#End Region

#Region " Events "
  ''' <summary>
  ''' ObjectAdded and ObjectRemoved come both from the top-level list's events and from the Notify
  ''' methods called for objects deeper in the tree.
  ''' </summary>
  Public Event ObjectAdded(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)
  Public Event ObjectRemoved(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)
  Public Event ObjectChanged(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)

  Public Event RenameRequested(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)
  Public Event SelectionRequested(ByVal sender As Object, ByVal e As SelectionRequestedEventArgs)

  Public Event BatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
  Public Event BatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)

  Public Event ChangesCancellationStarted(ByVal sender As Object, ByVal e As EventArgs)
  Public Event ChangesCancellationFinished(ByVal sender As Object, ByVal e As EventArgs)

  ''' <summary>
  ''' RefreshTreeRequested has no public Notify method here; only this class and its subclasses
  ''' raise it, through OnRefreshTreeRequested.
  ''' </summary>
  Public Event RefreshTreeRequested(ByVal sender As Object, ByVal e As EventArgs)
  Public Event RefreshSortRequested(ByVal sender As Object, ByVal e As EventArgs)

  Public Event ActionInvoking(ByVal sender As Object, ByVal e As ActionInvokingEventArgs)

  Public Event ExpansionRequested(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)

  Public Event ObjectErrorChanged(ByVal sender As Object, ByVal e As DisplayableObjectErrorChangedEventArgs)
  Public Event ValidateRequested(ByVal sender As Object, ByVal e As DisplayableObjectEventArgs)
#End Region

#End Region

#Region " IDisplayableObject interface "

  Private ReadOnly Property IDisplayableObject_TreeManager() As DisplayableObjectTreeManager Implements IDisplayableObject.TreeManager
    Get
      Return Me
    End Get
  End Property

  Private ReadOnly Property IDisplayableObject_Parent() As IDisplayableObject Implements IDisplayableObject.Parent
    Get
      Return Nothing
    End Get
  End Property

#Region " Misc "

  ''' <summary>
  ''' The root cannot be renamed: reading gives False, and setting throws NotImplementedException
  ''' whatever the value.
  ''' </summary>
  Private Property IDisplayableObject_AllowRename() As Boolean Implements IDisplayableObject.AllowRename
    Get
      Return False
    End Get
    Set(ByVal value As Boolean)
      Throw New System.NotImplementedException("The AllowRename property is not supported.")
    End Set
  End Property

#End Region

#Region " Display "

  Private ReadOnly Property IDisplayableObject_CurrentDisplayControl() As System.Windows.Forms.Control Implements IDisplayableObject.CurrentDisplayControl
    Get
      Return Nothing
    End Get
  End Property

  Private Function IDisplayableObject_GetDisplayControl() As System.Windows.Forms.Control Implements IDisplayableObject.GetDisplayControl
    Return Nothing
  End Function

#End Region

#Region " Errors "

  Private ReadOnly Property IDisplayableObject_ErrorMessage() As String Implements IDisplayableObject.ErrorMessage
    Get
      Return Nothing
    End Get
  End Property

#End Region

#Region " Rename "

  ''' <summary>
  ''' Does nothing, in line with AllowRename reading False.
  ''' </summary>
  Private Sub IDisplayableObject_Rename(ByVal newName As String) Implements IDisplayableObject.Rename
  End Sub

#End Region

#Region " Visibility "

  ''' <summary>
  ''' Stored only; it defaults to True through m_Visible.
  ''' </summary>
  Private Property IDisplayableObject_Visible() As Boolean Implements IDisplayableObject.Visible
    Get
      Return m_Visible
    End Get
    Set(ByVal value As Boolean)
      m_Visible = value
    End Set
  End Property

#End Region

#Region " Multiple selection "

  ''' <summary>
  ''' The base version gives the new object the manager as its parent.
  ''' </summary>
  Public Overridable Function CreateMultipleSelectionObject(ByVal selectedObjects As List(Of IDisplayableObject)) As MultipleDisplayableObject
    Return New MultipleDisplayableObject(Me)
  End Function

#End Region

#End Region

#Region " Object tree management methods "

  ''' <summary>
  ''' Lets objects below the top level, whose lists are not hooked here, report additions the same
  ''' way top-level ones do.
  ''' </summary>
  Public Sub NotifyObjectAdded(ByVal obj As DisplayableObject)
    OnObjectAdded(New DisplayableObjectEventArgs(obj))
  End Sub

  ''' <summary>
  ''' Raises ObjectRemoved while obj is still intact, then disposes obj and its whole subtree,
  ''' children first. Callers must not use obj afterwards.
  ''' </summary>
  Public Sub NotifyObjectRemoved(ByVal obj As DisplayableObject)
    OnObjectRemoved(New DisplayableObjectEventArgs(obj))
    DisposeObject(obj)
  End Sub

  Public Sub NotifyObjectChanged(ByVal obj As DisplayableObject)
    OnObjectChanged(New DisplayableObjectEventArgs(obj))
  End Sub

  Public Sub NotifyRenameRequested(ByVal obj As DisplayableObject)
    OnRenameRequested(New DisplayableObjectEventArgs(obj))
  End Sub

  ''' <summary>
  ''' Each On method is the single place its event is raised, so a subclass override that skips the
  ''' MyBase call suppresses that event.
  ''' </summary>
  Protected Overridable Sub OnObjectAdded(ByVal e As DisplayableObjectEventArgs)
    RaiseEvent ObjectAdded(Me, e)
  End Sub

  Protected Overridable Sub OnObjectRemoved(ByVal e As DisplayableObjectEventArgs)
    RaiseEvent ObjectRemoved(Me, e)
  End Sub

  Protected Overridable Sub OnObjectChanged(ByVal e As DisplayableObjectEventArgs)
    RaiseEvent ObjectChanged(Me, e)
  End Sub

  Protected Overridable Sub OnRenameRequested(ByVal e As DisplayableObjectEventArgs)
    RaiseEvent RenameRequested(Me, e)
  End Sub

  Protected Overridable Sub OnSelectionRequested(ByVal e As SelectionRequestedEventArgs)
    RaiseEvent SelectionRequested(Me, e)
  End Sub

  ''' <summary>
  ''' Packs the object with its old and new error messages into one event. It has no overridable On
  ''' method, so subclasses cannot intercept it.
  ''' </summary>
  Public Sub NotifyObjectErrorChanged(ByVal obj As IDisplayableObject, ByVal oldErrorMessage As String, ByVal newErrorMessage As String)
    RaiseEvent ObjectErrorChanged(Me, New DisplayableObjectErrorChangedEventArgs(obj, oldErrorMessage, newErrorMessage))
  End Sub

  ''' <summary>
  ''' Asks the displayer to validate the object again and show its error state.
  ''' </summary>
  Public Sub NotifyValidateRequested(ByVal obj As IDisplayableObject)
    RaiseEvent ValidateRequested(Me, New DisplayableObjectEventArgs(obj))
  End Sub

  ''' <summary>
  ''' Asks the displayer to expand the node of the object.
  ''' </summary>
  Public Sub NotifyExpansionRequested(ByVal obj As IDisplayableObject)
    RaiseEvent ExpansionRequested(Me, New DisplayableObjectEventArgs(obj))
  End Sub

  ''' <summary>
  ''' Called by the displayer when an object is double-clicked.
  ''' </summary>
  Public Sub NotifyDefaultActionInvoking(ByVal obj As IDisplayableObject)
    ' Only calls the overridable hook; no public event is raised for the default action.
    OnDefaultActionInvoking(New DisplayableObjectEventArgs(obj))
  End Sub

  ''' <summary>
  ''' Empty in the base manager, so a double-click does nothing unless a subclass overrides this.
  ''' </summary>
  Protected Overridable Sub OnDefaultActionInvoking(ByVal e As DisplayableObjectEventArgs)
  End Sub

  ''' <summary>
  ''' Called by the displayer before it validates the nodes on OK.
  ''' </summary>
  Public Overridable Sub OnTreeValidationBegin()
  End Sub

#Region " Batch Updates "
  Public Sub NotifyBatchUpdateStarted(ByVal e As System.EventArgs)
    OnBatchUpdateStarted(e)
  End Sub

  Public Sub NotifyBatchUpdateFinished(ByVal e As System.EventArgs)
    OnBatchUpdateFinished(e)
  End Sub

  ''' <summary>
  ''' Raises the event before setting the flag, so Started handlers still see InBatchUpdate as
  ''' False.
  ''' </summary>
  Protected Overridable Sub OnBatchUpdateStarted(ByVal e As EventArgs)
    RaiseEvent BatchUpdateStarted(Me, e)
    m_InBatchUpdate = True
  End Sub

  ''' <summary>
  ''' Clears the flag before raising, so Finished handlers see InBatchUpdate as False and can
  ''' refresh as if outside a batch.
  ''' </summary>
  Protected Overridable Sub OnBatchUpdateFinished(ByVal e As EventArgs)
    m_InBatchUpdate = False
    RaiseEvent BatchUpdateFinished(Me, e)
  End Sub
#End Region

#Region " Changes Cancellation events "

  Public Sub NotifyChangesCancellationStarted(ByVal e As System.EventArgs)
    OnChangesCancellationStarted(e)
  End Sub

  Public Sub NotifyChangesCancellationFinished(ByVal e As System.EventArgs)
    OnChangesCancellationFinished(e)
  End Sub

  ''' <summary>
  ''' Unlike the batch hooks, these do not touch m_CancellingChanges; CancelChanges sets and clears
  ''' that flag around them.
  ''' </summary>
  Protected Overridable Sub OnChangesCancellationStarted(ByVal e As EventArgs)
    RaiseEvent ChangesCancellationStarted(Me, e)
  End Sub

  Protected Overridable Sub OnChangesCancellationFinished(ByVal e As EventArgs)
    RaiseEvent ChangesCancellationFinished(Me, e)
  End Sub
#End Region

#Region " Tree refresh events "

  Protected Overridable Sub OnRefreshTreeRequested(ByVal e As EventArgs)
    RaiseEvent RefreshTreeRequested(Me, e)
  End Sub

  Public Sub NotifyRefreshSortRequested(ByVal e As System.EventArgs)
    OnRefreshSortRequested(e)
  End Sub

  Protected Overridable Sub OnRefreshSortRequested(ByVal e As EventArgs)
    RaiseEvent RefreshSortRequested(Me, e)
  End Sub

#End Region

#Region " Actions "
  ''' <summary>
  ''' Returns True when the action may go ahead. Any ActionInvoking handler can set e.Cancel to stop
  ''' it; for example, one handler setting Cancel makes this return False.
  ''' </summary>
  Public Function NotifyActionInvoking(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject) As Boolean
    Dim e As New ActionInvokingEventArgs(action, obj)
    OnActionInvoking(e)
    Return Not e.Cancel
  End Function

  Protected Overridable Sub OnActionInvoking(ByVal e As ActionInvokingEventArgs)
    RaiseEvent ActionInvoking(Me, e)
  End Sub
#End Region

#Region " Multiple objects batch updates "
  ''' <summary>
  ''' A multiple selection object (the sender) starts or finishes copying one change to every
  ''' selected object.
  ''' </summary>
  Public Sub NotifyMultipleObjectsBatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
    OnMultipleObjectsBatchUpdateStarted(sender, e)
  End Sub

  Public Sub NotifyMultipleObjectsBatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
    OnMultipleObjectsBatchUpdateFinished(sender, e)
  End Sub

  ''' <summary>
  ''' Empty hooks in the base manager; only subclasses give the multiple-object batch notifications
  ''' an effect.
  ''' </summary>
  Protected Overridable Sub OnMultipleObjectsBatchUpdateStarted(ByVal sender As Object, ByVal e As EventArgs)
  End Sub

  Protected Overridable Sub OnMultipleObjectsBatchUpdateFinished(ByVal sender As Object, ByVal e As EventArgs)
  End Sub
#End Region

#Region " Selection refresh and services "
  ''' <summary>
  ''' Shows the selected objects again: an empty batch update makes the displayer redisplay them
  ''' when it finishes. Inside a batch update the batch's own end does it.
  ''' </summary>
  Public Sub RefreshSelection()
    ' Inside a batch this returns at once. Starting a second batch would leave InBatchUpdate True
    ' and then clear it on finishing, ending the outer batch early.
    If InBatchUpdate Then Return
    NotifyBatchUpdateStarted(EventArgs.Empty)
    NotifyBatchUpdateFinished(EventArgs.Empty)
  End Sub

  ''' <summary>
  ''' Registers an object offering services (menus, tool tips, mouse events) to the tree's objects.
  ''' </summary>
  Public Sub AddService(ByVal service As Object)
    ' Duplicates are ignored by equality, so registering the same object twice leaves one entry in
    ' its first position.
    If Not m_Services.Contains(service) Then
      m_Services.Add(service)
    End If
  End Sub

  ''' <summary>
  ''' The first registered service of the asked type (the displayer's tool tips, menus...), or Nothing.
  ''' </summary>
  Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
    ' Matches with IsInstanceOfType, so a service is found by any base class or interface it has.
    ' When several services match, the first one registered wins.
    Return m_Services.FirstOrDefault(Function(service) serviceType.IsInstanceOfType(service))
  End Function
#End Region

#Region " Multiple selection replication "
  ''' <summary>
  ''' The object the displayer made for the last multiple selection.
  ''' </summary>
  Public Property CurrentMultipleSelection As MultipleDisplayableObject

  ''' <summary>
  ''' Stops and restarts copying a change of one selected object to the others, while the
  ''' manager itself changes several of them.
  ''' </summary>
  Public Sub SuspendMultipleSelectionReplicatePropertyChange()
    ' Both this method and its Resume counterpart do nothing when no multiple selection has been
    ' set.
    If CurrentMultipleSelection IsNot Nothing Then CurrentMultipleSelection.SuspendReplicatePropertyChange()
  End Sub

  Public Sub ResumeMultipleSelectionReplicatePropertyChange()
    If CurrentMultipleSelection IsNot Nothing Then CurrentMultipleSelection.ResumeReplicatePropertyChange()
  End Sub

  ''' <summary>
  ''' Shows on the editor of prop which selected containers a change made by the manager could
  ''' not be copied to.
  ''' </summary>
  Public Sub SetWarningMessage(ByVal prop As ObjectProperty, ByVal errors As Dictionary(Of IObjectPropertyContainer, Exception))
    ' Without a current multiple selection, the errors are dropped.
    If CurrentMultipleSelection IsNot Nothing Then CurrentMultipleSelection.SetPropertyReplicationWarning(prop, errors)
  End Sub
#End Region

#Region " Unused objects "
  ''' <summary>
  ''' Edits the objects under obj that nothing uses; the base manager has none to edit.
  ''' </summary>
  Public Overridable Sub OnEditUnusedObjects(ByVal obj As Object)
  End Sub
#End Region

#End Region

#Region " Object tree changes management "

  ''' <summary>
  ''' Initialize change collections so that new changes can be detected.
  ''' </summary>
  ''' <param name="recursive">Indicates if the changes must be read recursively through the object tree.</param>
  Public Overridable Sub InitChanges(ByVal recursive As Boolean) Implements IDisplayableObject.InitChanges
    ' The manager holds no values of its own, so with recursive False nothing happens. With True,
    ' each top-level object initializes its own subtree.
    If recursive Then
      For Each obj As IDisplayableObject In DisplayableObjects
        obj.InitChanges(True)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Save current changes to the model. After that, refresh the current values to be used as the previous values.
  ''' </summary>
  ''' <param name="recursive">Indicates if the changes must be read recursively through the object tree.</param>
  Public Overridable Sub SaveChanges(ByVal recursive As Boolean) Implements IDisplayableObject.SaveChanges
    ' As in InitChanges, with recursive False nothing is saved, because the root has no values of
    ' its own.
    If recursive Then
      For Each obj As IDisplayableObject In DisplayableObjects
        obj.SaveChanges(True)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Cancel current changes by reloading object values from the model.
  ''' </summary>
  ''' <param name="recursive">Indicates if the canceling must be read recursively through the object tree.</param>
  Public Overridable Sub CancelChanges(ByVal recursive As Boolean) Implements IDisplayableObject.CancelChanges

    ' Only the outermost call owns the cancellation. A nested call made while m_CancellingChanges
    ' is True gets isMainObj False and raises none of the start or finish events again.
    Dim isMainObj As Boolean = Not m_CancellingChanges
    Try
      If isMainObj Then
        m_CancellingChanges = True
        NotifyChangesCancellationStarted(EventArgs.Empty)
        ' The batch wraps the whole recursive cancel, so the displayer sees one batch covering
        ' every reloaded object rather than one change per object.
        NotifyBatchUpdateStarted(EventArgs.Empty)
      End If

      If recursive Then
        For Each obj As IDisplayableObject In DisplayableObjects
          obj.CancelChanges(True)
        Next
      End If

    Finally
      ' The nested Try blocks make each closing step run even if the one before throws: the batch
      ' ends, the finished event fires, and the flag is cleared. A failing child therefore cannot
      ' leave the manager stuck in batch or cancel mode.
      If isMainObj Then
        Try
          Try
            ' Checked so the batch is not ended a second time if it was already finished during
            ' the cancel.
            If InBatchUpdate Then
              NotifyBatchUpdateFinished(EventArgs.Empty)
            End If
          Finally
            If CancellingChanges Then
              NotifyChangesCancellationFinished(EventArgs.Empty)
            End If
          End Try
        Finally
          m_CancellingChanges = False
        End Try

      End If
    End Try
  End Sub

#End Region

#Region " Helper methods "

  ''' <summary>
  ''' ParamArray lets callers pass one object, several or none; all of them reach the displayer as
  ''' one request.
  ''' </summary>
  Public Sub RequestSelection(ByVal ParamArray objects() As IDisplayableObject)
    OnSelectionRequested(New SelectionRequestedEventArgs(objects))
  End Sub

  Public Function FindObject(ByVal predicate As Predicate(Of IDisplayableObject)) As IDisplayableObject
    Return FindObject(Me.DisplayableObjects, predicate)
  End Function

  ''' <summary>
  ''' Searches depth first in preorder: each object is tested before its children, and the first
  ''' match in list order is returned, or Nothing. For example, with top-level A (which has child
  ''' A1) followed by B, a predicate true for both A1 and B returns A1.
  ''' </summary>
  Public Function FindObject(ByVal objectsCollection As IList(Of IDisplayableObject), ByVal predicate As Predicate(Of IDisplayableObject)) As IDisplayableObject
    For Each obj As IDisplayableObject In objectsCollection
      If predicate(obj) Then
        Return obj
      Else
        Dim result As IDisplayableObject = FindObject(obj.DisplayableObjects, predicate)
        If result IsNot Nothing Then
          Return result
        End If
      End If
    Next
    Return Nothing
  End Function

  Public Function FindObject(Of T As IDisplayableObject)(ByVal predicate As Predicate(Of T)) As T
    Return FindObject(Of T)(Me.DisplayableObjects, predicate)
  End Function

  Public Function FindObject(Of T As IDisplayableObject)(ByVal objectsCollection As IList(Of IDisplayableObject), ByVal predicate As Predicate(Of T)) As T
    For Each obj As IDisplayableObject In objectsCollection
      ' Objects that are not of type T are never passed to the predicate, but their children are
      ' still searched.
      If TypeOf obj Is T AndAlso predicate(CType(obj, T)) Then
        Return CType(obj, T)
      Else
        Dim result As IDisplayableObject = FindObject(Of T)(obj.DisplayableObjects, predicate)
        If result IsNot Nothing Then
          Return CType(result, T)
        End If
      End If
    Next
    ' Returns Nothing, the default of T, when no object matches.
    Return Nothing
  End Function

#End Region

#Region " Private methods "

  Private Sub OnChildObjectInserted(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of IDisplayableObject))
    OnObjectAdded(New DisplayableObjectEventArgs(e.Element))
  End Sub

  Private Sub OnChildObjectRemoved(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.PowerListEventArgs(Of IDisplayableObject))
    OnObjectRemoved(New DisplayableObjectEventArgs(e.Element))
    ' Disposal comes after the event, so ObjectRemoved handlers still see the removed object
    ' intact.
    DisposeObject(e.Element)
  End Sub

  ''' <summary>
  ''' Children are disposed before their parent, so a parent's Dispose runs after its whole subtree
  ''' has been released.
  ''' </summary>
  Private Sub DisposeObject(ByVal obj As IDisplayableObject)

    ' Dispose children objects recursively
    For Each child As IDisplayableObject In obj.DisplayableObjects
      DisposeObject(child)
    Next

    If TypeOf obj Is IDisposable Then
      CType(obj, IDisposable).Dispose()
    End If
  End Sub

#End Region

#Region " Private declarations "

  ''' <summary>
  ''' Created by its initializer so the constructor can hook its events.
  ''' </summary>
  Private m_DisplayableObjects As New PowerList(Of IDisplayableObject)
  Private m_Actions As New DisplayableObjectActionCollection
  Private m_AllowMultipleSelection As Boolean = True
  Private m_SelectedObjects As New List(Of IDisplayableObject)

  Private m_InBatchUpdate As Boolean
  Private m_CancellingChanges As Boolean

  Private m_PersistentStateStore As New ObjectStateStore
  Private m_Visible As Boolean = True
  Private m_Image As System.Drawing.Image
  ''' <summary>
  ''' GetService searches this list in registration order.
  ''' </summary>
  Private m_Services As New List(Of Object)

#End Region

End Class
End Namespace
