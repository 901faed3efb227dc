' Base class for a node in a tree of displayable objects. Each node keeps its parent, which is
' fixed at construction, along with its own list of child nodes and the actions it offers. The
' node finds its tree manager by asking up the parent chain. Inserts into and removals from the
' child list are reported to that manager, and the child is told it joined or left the tree.
' Change, visibility, rename and error notices also go through the manager. A display control is
' built on request, either from a set type or from the manager, and validation is forwarded to it.
' The Init, Save and Cancel change calls walk down through the children.
Imports Braretix.Shared.Collections
Imports Braretix.Network.Win.Runtime

Namespace ObjectTree
Public MustInherit Class DisplayableObject
  Implements IDisplayableObject
  Implements ISupportsValidation
  Implements IImageAttributesProvider

  ''' <summary>
  ''' There is no setter, so the parent chain, and with it the reachable tree manager, is settled
  ''' when the object is constructed.
  ''' </summary>
  Private m_Parent As IDisplayableObject
  Private m_Actions As DisplayableObjectActionCollection
  ''' <summary>
  ''' Child nodes. The insert and remove handlers cast each element to DisplayableObject when a
  ''' manager is reachable, so children must derive from this class.
  ''' </summary>
  Private m_DisplayableObjects As PowerList(Of IDisplayableObject)

  Private m_DisplayControlType As System.Type
  ''' <summary>
  ''' Holds the control last produced by GetDisplayControl. Validate forwards to it while it is not
  ''' disposed.
  ''' </summary>
  Private m_CurrentDisplayControl As System.Windows.Forms.Control

  Private m_Visible As Boolean = True
  Private m_AllowRename As Boolean

  Public MustOverride ReadOnly Property DisplayName As String Implements IDisplayableObject.DisplayName
  ''' <summary>
  ''' Resolved through the parents on every read, so nothing is cached. An object whose chain ends
  ''' without a manager gets Nothing, and then every notification in this class is skipped.
  ''' </summary>
  Public ReadOnly Property TreeManager As DisplayableObjectTreeManager Implements IDisplayableObject.TreeManager
    Get
      If Parent IsNot Nothing Then Return Parent.TreeManager
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property Parent As IDisplayableObject Implements IDisplayableObject.Parent
    Get
      Return m_Parent
    End Get
  End Property
  ''' <summary>
  ''' An image set explicitly wins. Otherwise InternalGetImage is asked on each read, and setting
  ''' Nothing falls back to it again.
  ''' </summary>
  Public Overridable Property Image As Image Implements IDisplayableObject.Image
    Get
      Return If(m_Image, InternalGetImage())
    End Get
    Set(value As Image)
      m_Image = value
    End Set
  End Property
  Private m_Image As Image

  ''' <summary>
  ''' The image behind Image; an object without one returns Nothing.
  ''' </summary>
  Protected Overridable Function InternalGetImage() As Image
    Return Nothing
  End Function

  Public Overridable Property AllowRename As Boolean Implements IDisplayableObject.AllowRename
    Get
      Return m_AllowRename
    End Get
    Set(ByVal value As Boolean)
      m_AllowRename = value
    End Set
  End Property

  ''' <summary>
  ''' The type must derive from Control and have a public parameterless constructor, because
  ''' GetDisplayControl creates it with Activator and casts the result.
  ''' </summary>
  Public Property DisplayControlType As Type
    Get
      Return m_DisplayControlType
    End Get
    Set(ByVal value As Type)
      m_DisplayControlType = value
    End Set
  End Property

  Public ReadOnly Property Actions As DisplayableObjectActionCollection Implements IDisplayableObject.Actions
    Get
      Return m_Actions
    End Get
  End Property

  Public ReadOnly Property DisplayableObjects As PowerList(Of IDisplayableObject) Implements IDisplayableObject.DisplayableObjects
    Get
      Return m_DisplayableObjects
    End Get
  End Property

  Public ReadOnly Property CurrentDisplayControl As System.Windows.Forms.Control Implements IDisplayableObject.CurrentDisplayControl
    Get
      Return m_CurrentDisplayControl
    End Get
  End Property

  Public Property Visible As Boolean Implements IDisplayableObject.Visible
    Get
      Return m_Visible
    End Get
    Set(ByVal value As Boolean)
      ' The manager is told even when the value did not change.
      m_Visible = value
      If TreeManager IsNot Nothing Then TreeManager.NotifyObjectChanged(Me)
    End Set
  End Property

  Protected Sub New(ByVal parent As IDisplayableObject)
    m_Parent = parent
    m_DisplayableObjects = New PowerList(Of IDisplayableObject)
    m_Actions = New DisplayableObjectActionCollection

    ' These handlers turn child-list changes into manager notifications. See OnObjectInserted and
    ' OnObjectRemoved.
    AddHandler m_DisplayableObjects.Inserted, AddressOf OnObjectInserted
    AddHandler m_DisplayableObjects.Removed, AddressOf OnObjectRemoved


    ' Every object gets a Rename action. Its query lambda reads AllowRename each time it is asked,
    ' so changing AllowRename later changes the action's validity without rebuilding the actions.
    Me.Actions.Add(New DisplayableObjectAction("Rename", CType(ResourceImageManager.GetResourceImage("Rename"), Image), AddressOf OnRename, Function(a, o) Me.AllowRename))
  End Sub

  ''' <summary>
  ''' Builds a new control on each call. An explicit DisplayControlType comes first, then a manager
  ''' that implements IDisplayControlProvider, otherwise Nothing. The previous control is replaced,
  ''' not disposed, here.
  ''' </summary>
  Public Overridable Function GetDisplayControl() As System.Windows.Forms.Control Implements IDisplayableObject.GetDisplayControl
    If DisplayControlType IsNot Nothing Then
      SetCurrentDisplayControl(CType(Activator.CreateInstance(DisplayControlType), Windows.Forms.Control))
    ElseIf TypeOf TreeManager Is IDisplayControlProvider Then
      SetCurrentDisplayControl(CType(TreeManager, IDisplayControlProvider).GetDisplayControl(Me))
    Else
      SetCurrentDisplayControl(nothing)
    End If
    Return CurrentDisplayControl
  End Function

  Protected Sub SetCurrentDisplayControl(ByVal control As Windows.Forms.Control)
    m_CurrentDisplayControl = control
    ' The control receives the manager as it is now, which is Nothing if this object is not
    ' attached to a tree.
    If TypeOf m_CurrentDisplayControl Is IObjectTreeDisplayControl Then
      CType(m_CurrentDisplayControl, IObjectTreeDisplayControl).TreeManager = TreeManager
    End if
  End Sub

  Protected Overridable Sub OnObjectInserted(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IDisplayableObject))
    ' The manager is notified of the new child before the child's OnTreeManagerChanged runs with
    ' Nothing as the old manager. If this object has no manager, neither step happens.
    If TreeManager IsNot Nothing Then TreeManager.NotifyObjectAdded(DirectCast(e.Element, DisplayableObject))
    If TreeManager IsNot Nothing Then DirectCast(e.Element, DisplayableObject).OnTreeManagerChanged(Nothing, TreeManager)
  End Sub

  ''' <summary>
  ''' Called when the object joins or leaves the tree of a manager (it is added to or removed from a parent in a tree).
  ''' </summary>
  Protected Overridable Sub OnTreeManagerChanged(oldTreeManager As DisplayableObjectTreeManager, newTreeManager As DisplayableObjectTreeManager)
  End Sub

  Protected Overridable Sub OnObjectRemoved(ByVal sender As Object, ByVal e As PowerListEventArgs(Of IDisplayableObject))
    ' This mirrors insertion, with the manager passed as the old value and Nothing as the new one.
    If TreeManager IsNot Nothing Then TreeManager.NotifyObjectRemoved(DirectCast(e.Element, DisplayableObject))
    If TreeManager IsNot Nothing Then DirectCast(e.Element, DisplayableObject).OnTreeManagerChanged(TreeManager, Nothing)
  End Sub

  ''' <summary>
  ''' The base class has no state of its own to prepare. With recursive set, it only passes the call
  ''' down to each child depth-first, so an override that skips MyBase also skips the children.
  ''' </summary>
  Public Overridable Sub InitChanges(ByVal recursive As Boolean) Implements IDisplayableObject.InitChanges
    If recursive Then
      For Each obj As IDisplayableObject In DisplayableObjects
        obj.InitChanges(True)
      Next
    End If
  End Sub

  Public Overridable Sub SaveChanges(ByVal recursive As Boolean) Implements IDisplayableObject.SaveChanges
    If recursive Then
      For Each obj As IDisplayableObject In DisplayableObjects
        obj.SaveChanges(True)
      Next
    End If
  End Sub

  Public Overridable Sub CancelChanges(ByVal recursive As Boolean) Implements IDisplayableObject.CancelChanges
    If recursive Then
      For Each obj As IDisplayableObject In DisplayableObjects
        obj.CancelChanges(True)
      Next
    End If
  End Sub

  Protected Overridable Sub OnRename(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
    ' This only asks the manager to start a rename. The name itself changes through Rename.
    If TreeManager IsNot Nothing Then TreeManager.NotifyRenameRequested(Me)
  End Sub

  ''' <summary>
  ''' The base version does nothing. A renameable subclass has to override it to apply the new name.
  ''' </summary>
  Public Overridable Sub Rename(ByVal newName As String) Implements IDisplayableObject.Rename

  End Sub

  Public Overridable Sub Validate() Implements ISupportsValidation.Validate
    ' This is a no-op when no control exists, the control is disposed, or it does not support
    ' validation.
    If CurrentDisplayControl IsNot Nothing AndAlso Not CurrentDisplayControl.IsDisposed AndAlso TypeOf CurrentDisplayControl Is ISupportsValidation Then
      CType(CurrentDisplayControl, ISupportsValidation).Validate()
    End If
  End Sub

  ''' <summary>
  ''' The message of the object's last failed validation. Setting it tells the tree manager, which
  ''' raises ObjectErrorChanged.
  ''' </summary>
  Public Property ErrorMessage As String Implements IDisplayableObject.ErrorMessage
    Get
      Return m_ErrorMessage
    End Get
    Set(ByVal value As String)
      ' The old value is captured before it is overwritten so the manager receives both. The
      ' notice is sent even when the two are equal.
      Dim oldErrorMessage As String = m_ErrorMessage
      m_ErrorMessage = value
      If TreeManager IsNot Nothing Then TreeManager.NotifyObjectErrorChanged(Me, oldErrorMessage, value)
    End Set
  End Property
  Private m_ErrorMessage As String

#Region " Image attributes "
  Private m_ImageAttributes As New DisplayableObjectImageAttributeCollection

  ''' <summary>
  ''' Images that may stand beside the object in the tree; each attribute decides for the object
  ''' whether its image shows.
  ''' </summary>
  Public ReadOnly Property ImageAttributes As DisplayableObjectImageAttributeCollection
    Get
      Return m_ImageAttributes
    End Get
  End Property

  Private ReadOnly Property IImageAttributesProvider_Images As IEnumerable(Of Image) Implements IImageAttributesProvider.Images
    Get
      ' A fresh list is built on each read, keeping the collection's order. Each attribute is
      ' asked about this object at that moment.
      Return (From attribute In m_ImageAttributes Where attribute.ShouldDisplayImage(Me) Select attribute.Image).ToList()
    End Get
  End Property
#End Region
End Class
End Namespace
