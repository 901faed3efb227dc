' Stores a list of T in a configuration file under "add" entries. Items of a
' CustomConfigurationElement subclass are stored as they are; other types are wrapped in
' GenericElement(Of T) and unwrapped again when read. The collection is keyed by ElementKey, and
' Add, Insert and Remove first turn the item into an element to learn that key. CreateNewElement
' and GetElementKey are the hooks the configuration framework calls while reading the file back.
Namespace Configuration


  ''' <summary>
  ''' BasicMap collections write each entry as an "add" element and take their keys from
  ''' GetElementKey below.
  ''' </summary>
  <System.Configuration.ConfigurationCollection(GetType(Configuration.CustomConfigurationElement), AddItemName:="add", CollectionType:=System.Configuration.ConfigurationElementCollectionType.BasicMap)>
  Public Class GenericElementCollection(Of T)
    Inherits System.Configuration.ConfigurationElementCollection


    ' Public Methods
    Public Sub Add(item As T)
      Dim e As Configuration.CustomConfigurationElement

      ' Items that are already custom elements are used directly; any other value is wrapped so it
      ' gets a key from its text.
      If GetType(T).IsSubclassOf(GetType(Configuration.CustomConfigurationElement)) Then
        e = CType(CObj(item), Configuration.CustomConfigurationElement)
      Else
        e = New GenericElement(Of T)(item)
      End If
      ' An existing entry with the same key is removed first, so adding an existing key moves it
      ' to the end: with keys a, b, c, Add(b) leaves a, c, b.
      Dim prevElement As Configuration.CustomConfigurationElement = CType(Me.BaseGet(e.ElementKey), Configuration.CustomConfigurationElement)
      ' Remove the previous element if found to avoid future ElementAlreadtPresentException
      If prevElement IsNot Nothing Then
        Dim index As Integer = BaseIndexOf(prevElement)
        BaseRemoveAt(index)
      End If

      ' Add the element
      MyBase.BaseAdd(Me.Count, e)
    End Sub

    ''' <summary>
    ''' The old entry with the same key is removed before inserting, which shifts later indexes:
    ''' with a, b, c, Insert(0, c) gives c, a, b.
    ''' </summary>
    Public Sub Insert(index As Integer, item As T)
      Dim e As Configuration.CustomConfigurationElement
      If GetType(T).IsSubclassOf(GetType(Configuration.CustomConfigurationElement)) Then
        e = CType(CObj(item), Configuration.CustomConfigurationElement)
      Else
        e = New GenericElement(Of T)(item)
      End If

      Dim prevElement As Configuration.CustomConfigurationElement = CType(Me.BaseGet(e.ElementKey), Configuration.CustomConfigurationElement)
      ' Remove the previous element if found to avoid future ElementAlreadtPresentException
      If prevElement IsNot Nothing Then
        Dim prevIndex As Integer = BaseIndexOf(prevElement)
        BaseRemoveAt(prevIndex)
      End If

      ' Add the element
      MyBase.BaseAdd(index, e)
    End Sub

    ''' <summary>
    ''' The wrapper built here exists only to compute the key; a key that is not present leaves the
    ''' collection unchanged.
    ''' </summary>
    Public Sub Remove(item As T)
      Dim e As Configuration.CustomConfigurationElement
      If GetType(T).IsSubclassOf(GetType(Configuration.CustomConfigurationElement)) Then
        e = CType(CObj(item), Configuration.CustomConfigurationElement)
      Else
        e = New GenericElement(Of T)(item)
      End If

      Dim prevElement As Configuration.CustomConfigurationElement = CType(Me.BaseGet(e.ElementKey), Configuration.CustomConfigurationElement)

      If prevElement Is Nothing Then
        Return
      End If

      ' Just remove the element
      Dim index As Integer = BaseIndexOf(prevElement)
      BaseRemoveAt(index)
    End Sub

    Public Sub Clear()
      MyBase.BaseClear()
    End Sub

    ''' <summary>
    ''' Compares by key for custom element types and by Object.Equals on the unwrapped value
    ''' otherwise, scanning every element in order.
    ''' </summary>
    Public Function Contains(item As T) As Boolean
      For Each element As Configuration.CustomConfigurationElement In Me
        If GetType(T).IsSubclassOf(GetType(Configuration.CustomConfigurationElement)) Then
          ' The key is read from the item through late binding, since item is typed as T.
          If Object.Equals(element.ElementKey, CObj(item).ElementKey) Then
            Return True
          End If
        ElseIf Object.Equals(CType(element, GenericElement(Of T)).Value, item) Then
          Return True
        End If
      Next
      Return False

    End Function

    ''' <summary>
    ''' Returns a new list in collection order, unwrapping GenericElement entries and casting the
    ''' rest to T.
    ''' </summary>
    Public Function ToItemList() As List(Of T)
      Dim series As New List(Of T)
      For Each element As Configuration.CustomConfigurationElement In Me
        If TypeOf element Is GenericElement(Of T) Then
          series.Add(DirectCast(element, GenericElement(Of T)).Value)
        Else
          series.Add(CType(CObj(element), T))
        End If
      Next
      Return series
    End Function

    ' Protected Methods
    Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
      ' Called by the framework for each "add" entry it reads; element types are created through
      ' their parameterless constructor, other types get an empty wrapper.
      If GetType(T).IsSubclassOf(GetType(System.Configuration.ConfigurationElement)) Then
        Return CType(Activator.CreateInstance(GetType(T)), System.Configuration.ConfigurationElement)
      Else
        Return New GenericElement(Of T)
      End If
    End Function

    ''' <summary>
    ''' Elements that are not custom elements have no key here and yield Nothing.
    ''' </summary>
    Protected Overrides Function GetElementKey(element As System.Configuration.ConfigurationElement) As Object
      If TypeOf element Is Configuration.CustomConfigurationElement Then
        Return CType(element, Configuration.CustomConfigurationElement).ElementKey
      Else
        Return Nothing
      End If
    End Function


    ' Properties
    Default Public ReadOnly Property Item(index As Integer) As T
      Get
        ' Looks up by position and unwraps a GenericElement the same way as ToItemList.
        Dim element As Configuration.CustomConfigurationElement = CType(Me.BaseGet(index), Configuration.CustomConfigurationElement)
        If TypeOf element Is GenericElement(Of T) Then
          Return DirectCast(element, GenericElement(Of T)).Value
        Else
          Return CType(CObj(element), T)
        End If
      End Get
    End Property
    Default Public ReadOnly Property Item(name As String) As T
      Get
        ' Looks up by key, that is ElementKey, which for wrapped values is the value's text.
        Dim element As Configuration.CustomConfigurationElement = CType(Me.BaseGet(name), Configuration.CustomConfigurationElement)
        If TypeOf element Is GenericElement(Of T) Then
          Return DirectCast(element, GenericElement(Of T)).Value
        Else
          Return CType(CObj(element), T)
        End If
      End Get

    End Property

  End Class


End Namespace
