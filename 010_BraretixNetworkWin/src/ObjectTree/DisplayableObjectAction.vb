' An action that can be shown for a tree object. It pairs a text and an image with a callback that
' performs it and an optional query that decides whether it currently applies. An action can also
' carry a key, a sort weight, sub-actions, a group break and a shortcut. Before the callback runs,
' the target object's tree manager may veto the invocation.
Imports System.Drawing

Namespace ObjectTree
Public Class DisplayableObjectAction

  Private m_Key As String
  Private m_Weight As Integer
  Private m_CustomizedWeight As Boolean
  Private m_Text As String
  Private m_Image As Image
  ''' <summary>
  ''' Receives the action itself and the object it was invoked on.
  ''' </summary>
  Private m_Callback As Action(Of DisplayableObjectAction, IDisplayableObject)


  ''' <summary>
  ''' When this is Nothing, IsActionValid treats the action as always valid.
  ''' </summary>
  Private m_QueryCallback As Func(Of DisplayableObjectAction, IDisplayableObject, Boolean)

  Private m_SubActions As List(Of DisplayableObjectAction)
  Private m_BeginGroup As Boolean
  Private m_Shortcut As System.Windows.Forms.Shortcut = Windows.Forms.Shortcut.None

  Public ReadOnly Property Text As String
    Get
      Return m_Text
    End Get
  End Property

  Public ReadOnly Property Image As Image
    Get
      Return m_Image
    End Get
  End Property

  Public ReadOnly Property SubActions As List(Of DisplayableObjectAction)
    Get
      ' The list is created lazily on first read. HasSubActions checks the field directly so that
      ' querying it never allocates.
      If m_SubActions Is Nothing Then m_SubActions = New List(Of DisplayableObjectAction)
      Return m_SubActions
    End Get
  End Property

  Public ReadOnly Property HasSubActions As Boolean
    Get
      Return (not m_SubActions Is nothing AndAlso m_SubActions.Count > 0)
    End Get
  End Property

  Public Property BeginGroup As Boolean
    Get
      Return m_BeginGroup
    End Get
    Set(ByVal value As Boolean)
      m_BeginGroup = value
    End Set
  End Property

  Public Property Shortcut As System.Windows.Forms.Shortcut
    Get
      Return m_Shortcut
    End Get
    Set
      m_Shortcut = value
    End Set
  End Property

  ''' <summary>
  ''' Names the action in its collection.
  ''' </summary>
  Public ReadOnly Property Key As String
    Get
      Return m_Key
    End Get
  End Property

  ''' <summary>
  ''' Orders the actions of a collection, the heaviest first. Setting it marks the weight as
  ''' customized, so the collection keeps it when it renumbers the others.
  ''' </summary>
  Public Property Weight As Integer
    Get
      Return m_Weight
    End Get
    Set
      m_Weight = value
      ' Any assignment, even of the current value, marks the weight as customized.
      m_CustomizedWeight = True
    End Set
  End Property

  Public Property CustomizedWeight As Boolean
    Get
      Return m_CustomizedWeight
    End Get
    Set
      m_CustomizedWeight = value
    End Set
  End Property

  ''' <summary>
  ''' The keyed constructors chain to the unkeyed ones and then set Key. The unkeyed constructors
  ''' leave Key as Nothing.
  ''' </summary>
  Public Sub New(ByVal key As String, ByVal text As String, ByVal image As Image, ByVal callback As Action(Of DisplayableObjectAction, IDisplayableObject))
    Me.New(text, image, callback)
    m_Key = key
  End Sub

  Public Sub New(ByVal key As String, ByVal text As String, ByVal image As Image, ByVal callback As Action(Of DisplayableObjectAction, IDisplayableObject), ByVal queryCallback As Func(Of DisplayableObjectAction, IDisplayableObject, Boolean))
    Me.New(text, image, callback, queryCallback)
    m_Key = key
  End Sub

  Public Sub New(ByVal text As String, ByVal image As Image, ByVal callback As Action(Of DisplayableObjectAction, IDisplayableObject))
    m_Text = text
    m_Image = image
    m_Callback = callback
  End Sub

  Public Sub New(ByVal text As String, ByVal image As Image, ByVal callback As Action(Of DisplayableObjectAction, IDisplayableObject), ByVal queryCallback As Func(Of DisplayableObjectAction, IDisplayableObject, Boolean))
    m_Text = text
    m_Image = image
    m_Callback = callback
    m_QueryCallback = queryCallback
  End Sub

  Public Overridable Sub InvokeAction(ByVal obj As IDisplayableObject)
    Dim isValid As Boolean = True

    ' With no object, or no reachable manager, the callback runs without a veto. Otherwise
    ' NotifyActionInvoking returning False stops it. IsActionValid is not consulted here.
    If obj IsNot Nothing AndAlso obj.TreeManager IsNot Nothing Then
      isValid = obj.TreeManager.NotifyActionInvoking(Me, obj)
    End If

    If isValid AndAlso m_Callback IsNot Nothing Then
      m_Callback(Me, obj)
    End If
  End Sub

  ''' <summary>
  ''' For example, the Rename action added by DisplayableObject answers with that object's
  ''' AllowRename.
  ''' </summary>
  Public Overridable Function IsActionValid(ByVal obj As IDisplayableObject) As Boolean
    If m_QueryCallback Is Nothing Then
      Return True
    Else
      Return m_QueryCallback.Invoke(Me, obj)
    End If
  End Function

End Class
End Namespace
