' Event-argument classes for the edit layer: a key change paired with a mouse state, a selection
' region in window and logic rectangles, a cursor region change, a selection count change, a
' select-master swap, a cancellable link creation between two ports, a mouse event tagged with a
' shape region, a batch of model property changes, a cancellable property change and a collection
' of shape copy records. Most classes only hold the values passed to their constructors. The two
' cancellable classes inherit CancelEventArgs, so a handler can veto the action by setting Cancel.
' The classes share no state with each other.
#Region "Using"

Imports System.ComponentModel
Imports Braretix.Gpl.Graphics.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Geo = System.Drawing.Drawing2D
Imports ModelPropertyChangedEventArgs = Braretix.Gpl.Model.PropertyChangedEventArgs

#End Region

Namespace Edit.Events



   ''' <summary>
   ''' Carries a key event together with the mouse state at that moment and whether the key went
   ''' down or up.
   ''' </summary>
   Public Class KeyChangeEventArgs
      Inherits KeyEventArgs

      ' Get whether the key is Down(True) or Up(False)
      Private m_KeyDown As Boolean
      Private m_Mouse As System.Windows.Forms.MouseEventArgs

      Public ReadOnly Property KeyDown As Boolean
         Get
            Return m_KeyDown
         End Get
      End Property

      Public ReadOnly Property Mouse As System.Windows.Forms.MouseEventArgs
         Get
            Return m_Mouse
         End Get
      End Property

      Public Sub New(e As KeyEventArgs, mouse As System.Windows.Forms.MouseEventArgs, keyDown As Boolean)
         ' Only KeyData is passed on; KeyEventArgs derives KeyCode, Modifiers and the
         ' Alt/Control/Shift flags from it. Handled and SuppressKeyPress set on this object are
         ' separate from those of e.
         MyBase.New(e.KeyData)
         m_KeyDown = keyDown
         m_Mouse = mouse
      End Sub
   End Class

   ''' <summary>
   ''' Provides information about a change in selection region.
   ''' </summary>
   Public Class SelectionRegionChangedEventArgs
      Inherits EventArgs
      ''' <summary>
      ''' The window and logic rectangles are stored independently; nothing here checks that they
      ''' describe the same area.
      ''' </summary>
      Private m_WindowRegion As Rectangle
      Private m_LogicRegion As Rectangle

      ''' <summary>
      ''' The setter is Friend, so handlers outside this assembly can only read the region, while
      ''' code in the assembly can still change it after construction.
      ''' </summary>
      Public Property WindowRegion As Rectangle
         Get
            Return m_WindowRegion
         End Get
         Friend Set(value As Rectangle)
            m_WindowRegion = value
         End Set
      End Property

      Public Property LogicRegion As Rectangle
         Get
            Return m_LogicRegion
         End Get
         Friend Set(value As Rectangle)
            m_LogicRegion = value
         End Set
      End Property

      Public Sub New(windowRect As Rectangle, logicRect As Rectangle)
         Me.WindowRegion = windowRect
         Me.LogicRegion = logicRect
      End Sub
   End Class

   Public Class CursorChangeEventArgs
      Inherits EventArgs

      Private m_Index As Enums.MouseInShape

      ' Be used when CursorShape=display.display need it.
      Private m_Object As Object
      Private m_Controled As Boolean

      ''' <summary>
      ''' Every property of this class has a public setter, so any handler can replace its values
      ''' after construction.
      ''' </summary>
      Public Property Index As Enums.MouseInShape
         Get
            Return m_Index
         End Get
         Set(value As Enums.MouseInShape)
            m_Index = value
         End Set
      End Property

      Public Property [Object]() As Object
         Get
            Return m_Object
         End Get
         Set(value As Object)
            m_Object = value
         End Set
      End Property

      Public Property Controled As Boolean
         Get
            Return m_Controled
         End Get
         Set(value As Boolean)
            m_Controled = value
         End Set
      End Property

      Public Sub New(Index As Enums.MouseInShape, value As Object, ctrled As Boolean)
         m_Index = Index
         m_Object = value
         m_Controled = ctrled
      End Sub
   End Class

   Public Class SelectionChangedEventArgs
      Inherits EventArgs

      ' Be added.
      Private m_Added As Boolean
      ' Be removed.
      Private m_Removed As Boolean
      Private m_Count As Int32

      Public ReadOnly Property Added As Boolean
         Get
            Return m_Added
         End Get
      End Property

      Public ReadOnly Property Removed As Boolean
         Get
            Return m_Removed
         End Get
      End Property

      Public ReadOnly Property SelectionCount As Int32
         Get
            Return m_Count
         End Get
      End Property

      ''' <summary>
      ''' The three values are stored as given: nothing stops added and removed from both being
      ''' True, and the count is passed in rather than computed.
      ''' </summary>
      Public Sub New(added As Boolean, removed As Boolean, count As Int32)
         m_Added = added
         m_Removed = removed
         m_Count = count
      End Sub
   End Class

   ''' <summary>
   ''' Provides information about a change in SelectMaster.
   ''' </summary>
   Public Class SelectMasterChangedEventArgs
      Inherits EventArgs
      Private m_NewValue As Shape
      Private m_OldValue As Shape

      ''' <summary>
      ''' NewValue can be changed from inside the assembly, but OldValue is fixed once constructed.
      ''' </summary>
      Public Property NewValue As Shape
         Get
            Return m_NewValue
         End Get
         Friend Set(value As Shape)
            m_NewValue = value
         End Set
      End Property

      Public ReadOnly Property OldValue As Shape
         Get
            Return m_OldValue
         End Get
      End Property

      Public Sub New(newShape As Shape, oldShape As Shape)
         Me.m_NewValue = newShape
         Me.m_OldValue = oldShape
      End Sub
   End Class

   ''' <summary>
   ''' The parameterless CancelEventArgs base constructor leaves Cancel False, so link creation goes
   ''' ahead unless a handler sets it. Both ports can be swapped by handlers.
   ''' </summary>
   Public Class LinkCreatingEventArgs
      Inherits CancelEventArgs

      Private m_Inputport As IInputPort
      Private m_Outputport As IOutputPort

      Public Property InputPort As IInputPort
         Get
            Return m_Inputport
         End Get
         Set(v As IInputPort)
            m_Inputport = v
         End Set
      End Property

      Public Property OutputPort As IOutputPort
         Get
            Return m_Outputport
         End Get
         Set(value As IOutputPort)
            m_Outputport = value
         End Set
      End Property

      Public Sub New(inputPort As IInputPort, outputPort As IOutputPort)
         m_Inputport = inputPort
         m_Outputport = outputPort
      End Sub
   End Class


   ''' <summary>
   ''' Inside this namespace the unqualified name MouseEventArgs refers to this class, which is why
   ''' the other classes here spell out System.Windows.Forms.MouseEventArgs.
   ''' </summary>
   Public Class MouseEventArgs
      Inherits System.Windows.Forms.MouseEventArgs

      Sub New(e As System.Windows.Forms.MouseEventArgs, index As Enums.MouseInShape)
         ' Copies button, clicks, position and wheel delta from e. MouseAtRegion starts from index
         ' and can be changed through its property.
         MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
         m_RegionIndex = index
      End Sub

      ' The mouse at which region. 
      Private m_RegionIndex As Enums.MouseInShape

      ''' <summary>
      ''' Writable, so the region can be corrected after the event object has been built.
      ''' </summary>
      Public Property MouseAtRegion As Enums.MouseInShape
         Get
            Return m_RegionIndex
         End Get
         Set(value As Enums.MouseInShape)
            m_RegionIndex = value
         End Set
      End Property
   End Class


   ''' <summary>
   ''' Provides information about Batch ModelObjectsPropertyChanged.
   ''' </summary>
   Public Class ObjectsPropertyChangedEventArgs
      Inherits EventArgs

      ''' <summary>
      ''' Each instance starts with its own empty list. The getter returns this same list, so
      ''' callers fill the batch by adding to EventList directly.
      ''' </summary>
      Private m_EventList As New List(Of ModelPropertyChangedEventArgs)

      Public ReadOnly Property EventList As List(Of ModelPropertyChangedEventArgs)
         Get
            Return m_EventList
         End Get
      End Property

      Private m_PropertyName As String

      Public ReadOnly Property PropertyName As String
         Get
            Return m_PropertyName
         End Get
      End Property

      ''' <summary>
      ''' Only the name is set here; the list of individual changes is filled afterwards through
      ''' EventList.
      ''' </summary>
      Public Sub New(propertyName As String)
         m_PropertyName = propertyName
      End Sub
   End Class

   ''' <summary>
   ''' Unlike the batch class above, every member here, including the property name, has a public
   ''' setter.
   ''' </summary>
   Public Class PropertyChangingEventArgs
      Inherits CancelEventArgs

      Private m_NewValue As Object
      Private m_OldValue As Object
      ' Mark PropertyName.
      Private m_PropertyName As String

      Public Property NewValue As Object
         Get
            Return m_NewValue
         End Get
         Set(value As Object)
            m_NewValue = value
         End Set
      End Property

      Public Property OldValue As Object
         Get
            Return m_OldValue
         End Get
         Set(value As Object)
            m_OldValue = value
         End Set
      End Property

      Public Property PropertyName() As String
         Get
            Return m_PropertyName
         End Get
         Set(value As String)
            m_PropertyName = value
         End Set
      End Property

      Public Sub New(newValue As Object, oldValue As Object, propertyName As String)
         ' Passing False makes Cancel start unset, so the change proceeds unless a handler cancels
         ' it.
         MyBase.New(False)
         m_PropertyName = propertyName
         m_NewValue = newValue
         m_OldValue = oldValue
      End Sub
   End Class

   ''' <summary>
   ''' Copy collection event.
   ''' </summary>
   Public Class ShapeCopyCollectionEventArgs
      Inherits EventArgs

      Private m_ShapeCopyCollection As [Shared].Collections.PowerList(Of ShapeCopyInfo)
      ''' <summary>
      ''' Copy shape info records.
      ''' </summary>
      Public ReadOnly Property ShapeCopyCollection As [Shared].Collections.PowerList(Of ShapeCopyInfo)
         Get
            Return m_ShapeCopyCollection
         End Get
      End Property

      ''' <summary>
      ''' Keeps the given list reference as is. It is not copied and not checked for Nothing, so
      ''' later edits to that list show through ShapeCopyCollection.
      ''' </summary>
      Public Sub New(value As [Shared].Collections.PowerList(Of ShapeCopyInfo))
         m_ShapeCopyCollection = value
      End Sub
   End Class

End Namespace
