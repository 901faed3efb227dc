' Acts as the root of a project's tree of variable components, tracking every Variable that enters
' or leaves the tree. Adds and removes are caught by the node hooks, which attach or detach each
' Variable's change handlers, re-raise those changes as the manager's own events and notify the
' owning project. Subscription managers are created lazily, one per requested type, and share the
' manager's enabled flag. On deserialization the unserialized dictionary is rebuilt and the child
' collection's naming rules are reapplied.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Collections.Trees
Imports Braretix.Shared.Collections.Trees.Extensions
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization
Imports System.Runtime.InteropServices


Namespace Configuration.Variables

  <Serializable()> _
  Public Class VariableManager
    Inherits TreeComponent(Of IVariableComponent)
    Implements IDisposable

#Region " Members "
    
    <Braretix.Shared.Serialization.XmlElementName("Project")> Private m_Project As Project
    ''' <summary>
    ''' Not serialized, so both constructors must create it. It holds at most one manager per
    ''' requested type.
    ''' </summary>
    <NonSerialized()> Private m_SubscriptionManagers As Dictionary(Of Type, IPropertySubscriptionManager)
    ''' <summary>
    ''' Not serialized; this flag is copied onto each subscription manager when it is created.
    ''' </summary>
    <NonSerialized()> Private m_SubscriptionManagersEnabled As Boolean = True

#End Region

#Region " Events "

    Public Event VariableAdded(ByVal sender As Object, ByVal e As VariableEventArgs)
    Public Event VariableRemoved(ByVal sender As Object, ByVal e As VariableEventArgs)
    Public Event VariableValueChanged(ByVal sender As Object, ByVal e As VariableValueChangedEventArgs)
    Public Event VariableFullNameChanged(ByVal sender As Object, ByVal e As VariableFullNameChangedEventArgs)
    Public Event VariableTypeChanged(ByVal sender As Object, ByVal e As VariableTypeChangedEventArgs)

#End Region

#Region " Properties "

    <Browsable(False)> _
    Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
      Get
        Return MyBase.Name
      End Get
    End Property

    Public ReadOnly Property Project() As Project
      Get
        Return Me.m_Project
      End Get
    End Property

    <Cancellable(False)> _
    Public Overrides ReadOnly Property ChildNodesProp() As GenericProperty(Of TreeNodeComponentCollection(Of IVariableComponent))
      Get
        Return MyBase.ChildNodesProp
      End Get
    End Property

    ''' <summary>
    ''' The setter stores the flag and then pushes it to every cached manager; managers created
    ''' later read the stored flag instead.
    ''' </summary>
    Public Property SubscriptionManagersEnabled() As Boolean
      Get
        Return Me.m_SubscriptionManagersEnabled
      End Get
      Set(ByVal value As Boolean)
        Me.m_SubscriptionManagersEnabled = value
        If value Then
          Me.EnableSubscriptionManagers()
        Else
          Me.DisableSubscriptionManagers()
        End If
      End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal project As Project)
      MyClass.m_Project = project
      MyClass.m_SubscriptionManagers = New Dictionary(Of Type, IPropertySubscriptionManager)
    End Sub

#End Region

#Region " Protected Protected Constructors "

    ''' <summary>
    ''' The base constructor restores the serialized properties, including the project and child
    ''' nodes.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
      'We need to reinitialize the members that have not been deserialized
      MyClass.m_SubscriptionManagers = New Dictionary(Of Type, IPropertySubscriptionManager)
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Only managers that implement IDisposable are disposed; variable handlers stay attached and
    ''' the dictionary is not cleared.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
      For Each d As IDisposable In Me.m_SubscriptionManagers.Values.OfType(Of IDisposable)()
        d.Dispose()
      Next
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()
      ' The child collection keeps names unique, using an empty string as the separator before the
      ' added number.
      MyBase.ChildNodes.EnsureNamesUnique = True
      MyBase.ChildNodes.UniqueNameNumberSeparator = ""
    End Sub

    Protected Overrides Sub DeserializeProperty(ByVal prop As ObjectProperty, ByVal info As System.Runtime.Serialization.SerializationInfo)
      MyBase.DeserializeProperty(prop, info)
      ' Deserializing the child nodes property installs a new collection, so the rules from
      ' InitializeProperties are set again on it.
      If prop Is MyBase.ChildNodesProp Then
        MyBase.ChildNodes.EnsureNamesUnique = True
        MyBase.ChildNodes.UniqueNameNumberSeparator = ""
      End If
    End Sub

    ''' <summary>
    ''' Called when a Variable is added to the VariableManager collection.
    ''' </summary>
    ''' <param name="node">The TreeNode that was added.</param>
    ''' <param name="container">The TreeNodeContainer that was added to.</param>
    Protected Overrides Sub OnNodeAdded(ByVal node As ITreeNode(Of IVariableComponent), ByVal container As ITreeNodeContainer(Of IVariableComponent))
      ' The added node is handled first and then each descendant, so adding a whole subtree raises
      ' VariableAdded once per Variable inside it. The project is notified once per call.
      If TypeOf node Is Variable Then
        Me.OnVariableAdded(DirectCast(node, Variable))
      End If
      For Each n As ITreeNode(Of IVariableComponent) In node.Descendants(New TreeDepthFirstTraversal(Of IVariableComponent)(TreeDepthFirstTraversalMode.NewDescendantsFirst))
        If TypeOf n Is Variable Then
          Me.OnVariableAdded(DirectCast(n, Variable))
        End If
      Next
      Me.Project.NotifyProjectChanged()
    End Sub

    ''' <summary>
    ''' Called when a Variable is removed.
    ''' </summary>
    ''' <param name="node">The TreeNode that was removed.</param>
    ''' <param name="container">The TreeNodeContainer that was removed from.</param>
    Protected Overrides Sub OnNodeRemoved(ByVal node As ITreeNode(Of IVariableComponent), ByVal container As ITreeNodeContainer(Of IVariableComponent))
      ' This mirrors the add order: descendants are handled before the node itself, so listeners
      ' see children removed before their parent.
      For Each n As ITreeNode(Of IVariableComponent) In node.Descendants(New TreeDepthFirstTraversal(Of IVariableComponent)(TreeDepthFirstTraversalMode.DescendantsFirst))
        If TypeOf n Is Variable Then
          Me.OnVariableRemoved(DirectCast(n, Variable))
        End If
      Next
      If TypeOf node Is Variable Then
        Me.OnVariableRemoved(DirectCast(node, Variable))
      End If
      Me.Project.NotifyProjectChanged()
    End Sub

    Private Sub OnVariableAdded(ByVal var As Variable)
      AddHandler var.VariableValueChanged, AddressOf Me.OnVariableValueChanged
      AddHandler var.FullName.ValueChanged, AddressOf Me.OnVariableFullNameChanged
      AddHandler var.VariableTypeChanged, AddressOf Me.OnVariableTypeChanged
      RaiseEvent VariableAdded(Me, New VariableEventArgs(var))
    End Sub

    Private Sub OnVariableRemoved(ByVal var As Variable)
      If var.IsBound Then
        ' ToArray takes a snapshot because disposing a binding may change var.Bindings while it is
        ' being enumerated.
        For Each binding In var.Bindings.ToArray()
          binding.Dispose()
        Next
      End If
      ' The same AddressOf targets are used as in OnVariableAdded, so a removed variable stops
      ' forwarding its changes.
      RemoveHandler var.VariableValueChanged, AddressOf Me.OnVariableValueChanged
      RemoveHandler var.FullName.ValueChanged, AddressOf Me.OnVariableFullNameChanged
      RemoveHandler var.VariableTypeChanged, AddressOf Me.OnVariableTypeChanged
      RaiseEvent VariableRemoved(Me, New VariableEventArgs(var))
    End Sub

    Private Sub OnVariableValueChanged(ByVal sender As Object, ByVal e As VariableValueChangedEventArgs)
      RaiseEvent VariableValueChanged(Me, e)
    End Sub

    Private Sub OnVariableFullNameChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
      ' Events that report no real change are dropped. The variable is taken from the changed
      ' property's owner, and both names are passed as strings.
      If e.ValueChanged Then
        RaiseEvent VariableFullNameChanged(Me, New VariableFullNameChangedEventArgs(DirectCast(DirectCast(e.Property, ObjectMember).Owner, Variable), CStr(e.OldValue), CStr(e.NewValue)))
      End If
    End Sub

    Private Sub OnVariableTypeChanged(ByVal sender As Object, ByVal e As VariableTypeChangedEventArgs)
      RaiseEvent VariableTypeChanged(Me, e)
    End Sub

    Public Function GetVariable(ByVal fullName As String) As Variable
      Dim result As Object = Nothing
      Try
        ' The search goes through Project.VariableManager, not Me. The match is by Equals on the
        ' full name, and the first match in traversal order wins.
        result = Me.Project.VariableManager.GetVariables(Of Variable).FirstOrDefault(Function(v As Variable) v.FullName.Value.Equals(fullName))
      Catch ex As Exception
      End Try
      ' Any exception during the search is swallowed, so a failure looks the same as no match and
      ' returns Nothing.
      Return DirectCast(result, Variable)
    End Function

    Public Function GetVariables(Of T As Variable)() As List(Of T)
      Dim variables As New List(Of T)
      ' Subclasses of T are included, and results come in TraverseNodes order.
      Me.TraverseNodes(Sub(node) If TypeOf node Is T Then variables.Add(DirectCast(node, T)))
      Return variables
    End Function

    ''' <summary>
    ''' Gets the variables of the given type.
    ''' </summary>
    Public Function GetVariables(ByVal type As Type) As List(Of Variable)
      Dim variables As New List(Of Variable)
      ' A type that is not Variable or a subclass gives an empty list. For example,
      ' GetType(String) returns no items and the tree is not traversed.
      If GetType(Variable).IsAssignableFrom(type) Then
        Me.TraverseNodes(Sub(node) If type.IsInstanceOfType(node) Then variables.Add(DirectCast(node, Variable)))
      End If
      Return variables
    End Function

    Public Function GetSubscriptionManager(Of T)() As T
      If Not Me.m_SubscriptionManagers.ContainsKey(GetType(T)) Then
        ' T is built with this manager as its only constructor argument. Enabled is set before
        ' Initialize runs, and the instance is cached, so later calls return the same object.
        Dim m As IPropertySubscriptionManager = Activator.CreateInstance(GetType(T), Me)
        m.Enabled = Me.SubscriptionManagersEnabled
        m.Initialize()
        Me.m_SubscriptionManagers.Add(GetType(T), m)
      End If
      Return DirectCast(Me.m_SubscriptionManagers.Item(GetType(T)), T)
    End Function

    ''' <summary>
    ''' This only affects managers already in the cache.
    ''' </summary>
    Private Sub EnableSubscriptionManagers()
      For Each m As IPropertySubscriptionManager In Me.m_SubscriptionManagers.Values
        m.Enabled = True
      Next
    End Sub

    Private Sub DisableSubscriptionManagers()
      For Each m As IPropertySubscriptionManager In Me.m_SubscriptionManagers.Values
        m.Enabled = False
      Next
    End Sub

#End Region

  End Class

End Namespace
