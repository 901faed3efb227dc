Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

''' <summary>
''' Displayable object for BACnet IP Remote Device
''' </summary>
''' <remarks></remarks>
Public Class BacnetIPDisplayableRemoteObject
  Inherits PropertyContainerDisplayableObject

  ''' <summary>
  ''' Remote devices can never be renamed from the tree. The setter ignores any value, so callers
  ''' cannot turn renaming on.
  ''' </summary>
  Public Overrides Property AllowRename() As Boolean
    Get
      Return False
    End Get
    Set(value As Boolean)

    End Set
  End Property

  ''' <summary>
  ''' Initializes a new instance of the <see cref="BacnetIPDisplayableRemoteObject"></see> class.
  ''' </summary>
  ''' <param name="parent">the parent object</param>
  ''' <param name="container">the property container for the object</param>
  ''' <remarks></remarks>
  Public Sub New(ByVal parent As IDisplayableObject, ByVal container As IObjectPropertyContainer)
    MyBase.New(parent, container)
  End Sub

End Class
