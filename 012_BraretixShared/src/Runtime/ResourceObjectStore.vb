Imports System.Resources

Namespace Runtime
  ''' <summary>
  ''' Serves the objects (images, icons) of a resource manager. A store registered in the
  ''' <see cref="CustomizablePropertyManager"/> under GetType(ResourceObjectStore) and a store name
  ''' replaces the default resources of that name, which is how a skin swaps the images.
  ''' </summary>
  Public Class ResourceObjectStore

    Private m_ResourceManager As ResourceManager

    Public ReadOnly Property ResourceManager As ResourceManager
      Get
        Return m_ResourceManager
      End Get
    End Property

    Public Sub New(ByVal manager As ResourceManager)
      m_ResourceManager = manager
    End Sub

    ''' <summary>
    ''' The object of this store's resources under the key, or Nothing.
    ''' </summary>
    Protected Overridable Function GetResourcesObject(ByVal key As String) As Object
      Return m_ResourceManager.GetObject(key)
    End Function

    Public Shared Function GetResourceObject(ByVal name As String, ByVal storeName As String, ByVal defaultManager As ResourceManager) As Object
      Return GetResourceObject(name, storeName, defaultManager, False)
    End Function

    ''' <summary>
    ''' The object from the store registered under storeName, else from defaultManager. With
    ''' useDefaultWhenMissing, a name the registered store lacks is also taken from defaultManager.
    ''' </summary>
    Public Shared Function GetResourceObject(ByVal name As String, ByVal storeName As String, ByVal defaultManager As ResourceManager, ByVal useDefaultWhenMissing As Boolean) As Object
      Dim store As ResourceObjectStore = TryCast(CustomizablePropertyManager.GetPropertyValue(GetType(ResourceObjectStore), storeName, Nothing), ResourceObjectStore)
      If store IsNot Nothing Then
        Dim result As Object = store.GetResourcesObject(name)
        If result IsNot Nothing OrElse Not useDefaultWhenMissing Then Return result
      End If
      Return defaultManager.GetObject(name)
    End Function

  End Class
End Namespace
