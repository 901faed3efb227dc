' ShapeProperty holds one named value that a shape owns. Changing it raises its own
' PropertyChanged and then reports to the owner, which raises the change again at shape level. A
' property can have linked followers: new values, serialized text and initial values set on a
' source are pushed down through them. ShapePropertyCollection assigns the owner as properties are
' inserted, clears it as they are removed, and looks properties up by name regardless of case.
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared

Namespace Shapes
  ''' <summary>
  ''' Represents a property of a shape.
  ''' </summary>
  Public MustInherit Class ShapeProperty
    Implements INotifyPropertyChanged

    Private m_Name As String

    Private m_Value As Object

    Private m_Owner As Shape

    ''' <summary>
    ''' Created on the first AddLinkedProperty; Nothing means no followers.
    ''' </summary>
    Private m_LinkedProperties As List(Of ShapeProperty)

    ''' <summary>The property this one is linked to (AddLinkedProperty), whose value it follows.</summary>
    Private m_LinkSource As ShapeProperty

    ''' <summary>
    ''' Serialized text received through SetSerializedValue; AddLinkedProperty prefers it over Value
    ''' when syncing a new follower.
    ''' </summary>
    Private m_SerializedValue As String

    Private m_Tag As Object

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public MustOverride ReadOnly Property CanBeSerialized As Boolean
    Friend MustOverride Function GetValueToSerialize() As String

    Public ReadOnly Property Owner As Shape
      Get
        Return m_Owner
      End Get
    End Property

    Public Overridable Property Value As Object
      Get
        Return m_Value
      End Get
      Set(ByVal Value As Object)
        ' Object.Equals treats two Nothing values as equal and compares by value, so assigning an
        ' unchanged value raises nothing; subclasses change how a value is stored by overriding
        ' InternalSetValue.
        If Not Object.Equals(m_Value, Value) Then
          InternalSetValue(Value)
        End If
      End Set
    End Property

    Public ReadOnly Property Name As String
      Get
        Return m_Name
      End Get
    End Property

    Public Overridable ReadOnly Property CanBeRemoved As Boolean
      Get
        Return True
      End Get
    End Property

    Friend Property Tag As Object
      Get
        Return m_Tag
      End Get
      Set(ByVal Value As Object)
        m_Tag = Value
      End Set
    End Property

    Protected Sub New(ByVal propName As String)
      Me.New(propName, Nothing)
    End Sub

    Public Sub New(ByVal propName As String, ByVal initialValue As Object)
      MyBase.New()
      m_Name = propName
      ' The initial value is stored without raising any event.
      m_Value = initialValue
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
      RaiseEvent PropertyChanged(Me, e)

      ' Listeners on the property hear first, then the owner, which runs its per-property hook and
      ' raises its own event.
      If m_Owner IsNot Nothing Then
        m_Owner.NotifyPropertyChanged(Me, e.OldValue, e.NewValue)
      End If
    End Sub

    Friend Overridable Sub SetOwner(ByVal owner As Shape)
      m_Owner = owner
    End Sub

    Friend Overridable Sub SetSerializedValue(ByVal serializedValue As String)
      m_SerializedValue = serializedValue
      ' Serialized text goes down the whole chain of followers recursively.
      If m_LinkedProperties IsNot Nothing Then
        For Each prop As ShapeProperty In m_LinkedProperties
          prop.SetSerializedValue(serializedValue)
        Next
      End If
    End Sub

    Public Overridable Sub CopyTo(ByVal prop As ShapeProperty)
      prop.Value = Value
    End Sub

    Friend ReadOnly Property LinkSource As ShapeProperty
      Get
        Return m_LinkSource
      End Get
    End Property

    Friend ReadOnly Property LinkedProperties As IEnumerable(Of ShapeProperty)
      Get
        ' Gives an empty list when there are no followers, so callers can enumerate without a
        ' Nothing check.
        Return If(m_LinkedProperties, New List(Of ShapeProperty)())
      End Get
    End Property

    Friend Sub ClearLinkedProperties()
      ' Followers keep their LinkSource after this.
      If m_LinkedProperties IsNot Nothing Then m_LinkedProperties.Clear()
    End Sub

    Public Sub AddLinkedProperty(ByVal prop As ShapeProperty)
      If m_LinkedProperties Is Nothing Then m_LinkedProperties = New List(Of ShapeProperty)()
      m_LinkedProperties.Add(prop)
      ' Records the source, then syncs the follower at once: pending serialized text if any,
      ' otherwise the current value, set without events.
      prop.m_LinkSource = Me
      If m_SerializedValue IsNot Nothing Then
        prop.SetSerializedValue(m_SerializedValue)
      Else
        prop.FastSetValue(Value)
      End If
    End Sub

    ''' <summary>
    ''' Only to be used when adding a linked property
    ''' </summary>
    Friend Sub FastSetValue(ByVal newValue As Object)
      ' Sets the value with no equality check and no events, and repeats this down all followers
      ' recursively.
      m_Value = newValue
      If m_LinkedProperties IsNot Nothing Then
        For Each prop As ShapeProperty In m_LinkedProperties
          prop.FastSetValue(m_Value)
        Next
      End If
    End Sub

    Protected Overridable Sub InternalSetValue(ByVal newValue As Object)
      Dim oldValue As Object = m_Value
      m_Value = newValue
      Me.OnPropertyChanged(New PropertyChangedEventArgs(Me, Name, oldValue, m_Value))
      ' Followers are updated through their own Value setter, so each compares and raises events
      ' itself. If the source is set to 5, a follower holding 3 changes and raises events, while
      ' one already at 5 stays silent.
      If m_LinkedProperties IsNot Nothing Then
        For Each prop As ShapeProperty In m_LinkedProperties
          prop.Value = m_Value
        Next
      End If
    End Sub

  End Class

  Public Class ShapePropertyCollection
    Inherits PowerList(Of ShapeProperty)

    Private m_Owner As Shape

    Public ReadOnly Property Owner As Shape
      Get
        Return m_Owner
      End Get
    End Property

    Public ReadOnly Property HasPropertiesToSerialize As Boolean
      Get
        ' An empty collection, or one with no serializable property, gives False.
        For Each prop As ShapeProperty In Me
          If prop.CanBeSerialized Then
            Return True
          End If
        Next
        Return False
      End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As ShapeProperty
      Get
        ' Gives Nothing for an unknown name, so callers such as Shape.Description need the
        ' property to exist.
        Return GetProperty(name)
      End Get
    End Property

    Public Sub New(ByVal owner As Shape)
      MyBase.New()
      m_Owner = owner
    End Sub

    Public Function GetProperty(ByVal name As String) As ShapeProperty
      For Each prop As ShapeProperty In Me
        ' Matching ignores case, so "description" finds "Description"; with duplicate names the
        ' first one listed wins.
        If String.Equals(name, prop.Name, StringComparison.InvariantCultureIgnoreCase) Then Return prop
      Next
      Return Nothing
    End Function

    Protected Overrides Sub OnInserted(ByVal index As Integer, ByVal value As ShapeProperty)
      ' The owner must be set on insert, otherwise value changes would not reach the shape's
      ' events.
      value.SetOwner(m_Owner)
      MyBase.OnInserted(index, value)
    End Sub

    Protected Overrides Sub OnRemoved(ByVal index As Integer, ByVal value As ShapeProperty)
      value.SetOwner(Nothing)
      MyBase.OnRemoved(index, value)
    End Sub

    Public Overloads Function Contains(ByVal name As String) As Boolean
      Return GetProperty(name) IsNot Nothing
    End Function

  End Class

End Namespace
