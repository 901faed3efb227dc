' Shows a PowerList of property containers as a group node with one child node per container. The
' group maps each collection element to a new element node and, on removal, drops the child whose
' Container is that element. Each element node carries a Delete action that removes its container
' from the parent group's collection, and its validation also validates the container's own
' properties.
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Network.Win.Runtime

Namespace ObjectTree

  Public Class DisplayablePropertyContainerCollectionElement(Of T As {Class, IObjectPropertyContainer})
    Inherits PropertyContainerDisplayableObject
    Implements IRemovableObject

#Region " CTOR "

    Public Sub New(ByVal parent As IDisplayableObject, ByVal container As IObjectPropertyContainer)
      MyBase.New(parent, container)

      ' The Delete action calls RemoveElementFromCollection directly.
      Actions.Add(New DisplayableObjectAction("Delete", ResourceImageManager.GetResourceImage("Delete"), AddressOf RemoveElementFromCollection))
    End Sub

#End Region

#Region " Public Properties "

    Private m_SupportsRemove As Boolean = True
    Public Property SupportsRemove() As Boolean Implements IRemovableObject.SupportsRemove
      Get
        Return m_SupportsRemove
      End Get
      Set(ByVal value As Boolean)
        m_SupportsRemove = value
      End Set
    End Property

    ''' <summary>
    ''' Read by InternalGetImage; when set, it takes precedence over the base image.
    ''' </summary>
    Private m_Image As Image
    ''' <summary>
    ''' An image set here replaces the one the element would show.
    ''' </summary>
    Public Shadows Property Image() As Image
      Get
        Return MyBase.Image
      End Get
      Set(ByVal value As Image)
        m_Image = value
      End Set
    End Property

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Removes the container at once, through the same path as the Delete action.
    ''' </summary>
    Public Sub Remove(ByVal allowedToAskConfirmation As Boolean) Implements IRemovableObject.Remove
      RemoveElementFromCollection()
    End Sub

#End Region

#Region " Private methods "

    Private Sub RemoveElementFromCollection()
      ' Only a parent group with the same T owns the collection; under any other parent, nothing
      ' is removed.
      If TypeOf (Parent) Is DisplayablePropertyContainerCollectionGroup(Of T) Then
        CType(Parent, DisplayablePropertyContainerCollectionGroup(Of T)).Collection.Remove(CType(Container, T))
      End If
    End Sub

#End Region

#Region " Overrides "

    Protected Overrides Function InternalGetImage() As Image
      If m_Image IsNot Nothing Then
        Return m_Image
      End If
      Return MyBase.InternalGetImage()
    End Function

    Public Overloads Overrides Sub Validate()
      MyBase.Validate()
      Container.ValidateProperties()
    End Sub

#End Region

  End Class

  Public Class DisplayablePropertyContainerCollectionGroup(Of T As {Class, IObjectPropertyContainer})
    Inherits DisplayableObjectCollectionGroup(Of T)

#Region " CTOR "

    Public Sub New(ByVal parent As IDisplayableObject, ByVal displayName As String, ByVal collection As PowerList(Of T))
      MyBase.New(parent, displayName, collection)
    End Sub

#End Region

#Region " Abstract Methods implementation "

    Private m_SupportsElementRemove As Boolean = True
    Public Property SupportsElementRemove() As Boolean
      Get
        Return m_SupportsElementRemove
      End Get
      Set(ByVal value As Boolean)
        m_SupportsElementRemove = value
      End Set
    End Property

    ''' <summary>
    ''' Each element node gets the group as its parent, so its Delete action finds this group's
    ''' Collection.
    ''' </summary>
    Protected Overrides Sub AddCollectionElementToDisplayableObjects(ByVal element As T)
      Dim newObj As New DisplayablePropertyContainerCollectionElement(Of T)(Me, element)
      DisplayableObjects.Add(newObj)
    End Sub

    Protected Overrides Sub RemoveCollectionElementFromDisplayableObjects(ByVal element As T)
      ' Matches Container by reference, so an equal but distinct container is not matched; only
      ' the first matching node is removed.
      DisplayableObjects.Remove(DisplayableObjects.OfType(Of PropertyContainerDisplayableObject).FirstOrDefault(Function(obj As PropertyContainerDisplayableObject) obj.Container Is element))
    End Sub

#End Region

  End Class
End Namespace
