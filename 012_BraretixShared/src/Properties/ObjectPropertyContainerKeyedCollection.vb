' Keeps, beside the list of containers, an IdentityStore that maps string keys to elements, so
' elements can be found and removed by key and their keys survive serialization. On insertion, an
' element is registered under its own key if it provides one, otherwise under a key from
' IdentityGenerator, which is also handed to an element that accepts a key. AddElement registers a
' caller-chosen key first and suppresses automatic registration. The store itself is not
' serialized: GetObjectData writes one key entry per index, and after deserialization those
' entries are matched back to elements by position.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Identity
Imports Braretix.Shared.Serialization

Namespace Properties

   ''' <summary>
   ''' A specialized <see cref="ObjectPropertyContainerCollection(Of T)">object property container collection</see>
   ''' designed to store keyed <see cref="IObjectPropertyContainer">object property containers</see>.
   ''' </summary>
   ''' <typeparam name="T">The type of the object property containers to store in this keyed collection.</typeparam>
   ''' <remarks>
   ''' <para>
   ''' As a generic type, this collections derives from <see cref="KeyedCollection(Of TKey, TValue)"></see> but replaces
   ''' the dependency on a key generation function by a dependency on a <see cref="IIdentityGenerator">key generator</see>
   ''' to handle key generation.
   ''' </para>
   ''' <para>
   ''' Note that an <see cref="IIdentityGenerator"/> MUST always be specified for proper functioning of this collection.
   ''' *</para>
   ''' <para>
   ''' Any collection change notification is forwarded to the <see cref="ObjectPropertyContainerCollection(Of T).PropertyValueChanged">PropertyValueChanged</see>
   ''' and <see cref="ObjectPropertyContainerCollection(Of T).PropertyChanging">PropertyChanging</see>
   ''' events of its owning property.
   ''' </para>
   ''' </remarks>
   <Serializable>
   Public Class ObjectPropertyContainerKeyedCollection(Of T As IObjectPropertyContainer)
      Inherits ObjectPropertyContainerCollection(Of T)
      Implements IKeyedGenericCollection(Of T)

      ''' <summary>
      ''' Keys read during SetObjectData, by element index, held until OnAfterDeserialization
      ''' applies them.
      ''' </summary>
      <NonSerialized>
      Private m_DeserializedElementKeys As Dictionary(Of Integer, String)
      <NonSerialized>
      Private m_ElementIdentities As IdentityStore
      Private ReadOnly Property ElementIdentities As IdentityStore
         Get
            Return m_ElementIdentities
         End Get
      End Property

      <XmlElementName("IdentityGenerator")>
      Private m_IdentityGenerator As IIdentityGenerator
      Public Property IdentityGenerator As IIdentityGenerator Implements IKeyedCollection.IdentityGenerator
         Get
            Return m_IdentityGenerator
         End Get
         Set(value As IIdentityGenerator)
            m_IdentityGenerator = value
         End Set
      End Property

      ''' <summary>
      ''' True only while AddElement calls Add, so OnInserted does not register a second identity
      ''' for an element already registered under the caller's key.
      ''' </summary>
      <NonSerialized>
      Private m_ManualInsertion As Boolean
      Public Sub New()
         m_ElementIdentities = New IdentityStore()
         m_IdentityGenerator = New IncrementalIdentityGenerator()
      End Sub
      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)
         ' The store is NonSerialized, so it starts empty here and is filled by
         ' ApplyDeserializeElementKeys.
         m_ElementIdentities = New IdentityStore()
      End Sub

      Protected Overrides Sub OnInserted(index As Integer, value As T)
         ' Keys are not generated while deserializing, because the stored keys are restored by
         ' index afterwards.
         If Not Deserializing AndAlso Not m_ManualInsertion Then
            RegisterElementKey(value)
         End If
         MyBase.OnInserted(index, value)
      End Sub

      Protected Overrides Sub OnRemoved(index As Integer, value As T)
         If Not Deserializing Then
            UnregisterElementKey(value)
         End If
         MyBase.OnRemoved(index, value)
      End Sub

      Protected Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
         MyBase.GetObjectData(info, context)
         SerializeElementKeys(info)
      End Sub

      Protected Overrides Sub SetObjectData(info As SerializationInfo)
         MyBase.SetObjectData(info)
         DeserializeElementKeys(info)
      End Sub

      Protected Overrides Sub OnAfterDeserialization(info As SerializationInfo)
         MyBase.OnAfterDeserialization(info)
         ApplyDeserializeElementKeys()
      End Sub

      Private Sub SerializeElementKeys(ByVal info As SerializationInfo)
         ' One entry per element, named by position: the third element's key goes under elem2_key.
         For i As Integer = 0 To Count - 1 Step 1
            Dim elementKey As String = GetElementKey(Me(i))
            info.AddValue(String.Format("elem{0}_key", i), elementKey)
         Next
      End Sub
      Private Sub DeserializeElementKeys(ByVal info As SerializationInfo)
         m_DeserializedElementKeys = New Dictionary(Of Integer, String)()
         Dim keyObject As Object = Nothing
         Dim index As Integer = 0
         Dim indexKey As String = String.Format("elem{0}_key", index)
         ' Reading stops at the first missing index, so entries elem0_key, elem1_key and elem3_key
         ' load only indices 0 and 1. A value that is not a String is stored as Nothing and later
         ' ignored.
         While SerializationTools.TryGetElementInSerializationInfo(info, indexKey, keyObject)
            m_DeserializedElementKeys.Add(index, TryCast(keyObject, String))
            index += 1
            indexKey = String.Format("elem{0}_key", index)
         End While
      End Sub

      Private Sub ApplyDeserializeElementKeys()
         If m_DeserializedElementKeys Is Nothing Then
            Return
         End If

         For i As Integer = 0 To Count - 1 Step 1
            Dim elementKey As String = Nothing
            ' Elements whose index has no key, or a Nothing key, stay unregistered.
            m_DeserializedElementKeys.TryGetValue(i, elementKey)
            If elementKey IsNot Nothing Then
               'Register element identity
               Dim thisElement As T = Me(i)
               ElementIdentities.Add(New Identity.Identity(elementKey, thisElement))
               'Fix kay.
               Dim keyAwareElement As IIdentityKeyAware = TryCast(thisElement, IIdentityKeyAware)
               ' A key the element already carries is kept; only an empty one is replaced.
               If keyAwareElement IsNot Nothing AndAlso String.IsNullOrEmpty(keyAwareElement.Key) Then
                  keyAwareElement.SetKey(elementKey)
               End If
            End If
         Next
         ' Cleared so the keys are applied once; a later call returns at the Nothing check.
         m_DeserializedElementKeys = Nothing
      End Sub

      Private Sub RegisterElementKey(ByVal element As T)
         If TypeOf element Is IIdentityKeyProvider Then
            ' A non-Nothing key from the element itself is registered as is and never written
            ' back; a Nothing key falls through to generation.
            Dim identityKey As String = CType(element, IIdentityKeyProvider).GetKey()
            If identityKey IsNot Nothing Then
               'Register element identity
               ElementIdentities.Add(New Identity.Identity(identityKey, element))
               Return
            End If
         End If

         'We can generate the key, but we need a key generator
         If IdentityGenerator Is Nothing Then
            Throw New InvalidOperationException("Missing identity key generator")
         End If

         ' The generator gets the current store along with the element, and the identity it
         ' returns is added unchanged.
         Dim newIdentity As Identity.Identity = IdentityGenerator.GenerateObjectIdentity(element, ElementIdentities)
         ElementIdentities.Add(newIdentity)

         Dim keyAwareObject As IIdentityKeyAware = TryCast(element, IIdentityKeyAware)
         If keyAwareObject IsNot Nothing AndAlso String.IsNullOrEmpty(keyAwareObject.Key) Then
            keyAwareObject.SetKey(newIdentity.Key)
         End If
      End Sub

      Private Sub UnregisterElementKey(ByVal element As T)
         'Remove element identity
         Dim elementKey As String = ElementIdentities.GetKeyFromObject(element)
         If elementKey IsNot Nothing Then
            ElementIdentities.RemoveKey(elementKey)
         End If

         'Reset element key.
         Dim keyAwareObject As IIdentityKeyAware = TryCast(element, IIdentityKeyAware)
         ' The element's key is cleared only when it equals the registered key, so an element
         ' holding another key keeps it.
         If keyAwareObject IsNot Nothing AndAlso String.Equals(keyAwareObject.Key, elementKey) Then
            keyAwareObject.SetKey(Nothing)
         End If
      End Sub

      ''' <summary>
      ''' Generic and non-generic lookups read the same store, so both kinds of caller see the same
      ''' keys.
      ''' </summary>
      Public Function GetElementKey(ByVal element As T) As String Implements IKeyedGenericCollection(Of T).GetElementKey
         Return ElementIdentities.GetKeyFromObject(element)
      End Function
      Private Function IKeyedCollection_GetElementKey(ByVal element As Object) As String Implements IKeyedCollection.GetElementKey
         Return ElementIdentities.GetKeyFromObject(element)
      End Function

      Public Function GetElementFromKey(ByVal key As Object) As T Implements IKeyedGenericCollection(Of T).GetElementFromKey
         Return ElementIdentities.GetObjectFromKey(key)
      End Function
      Private Function IKeyedCollection_GetElementFromKey(ByVal key As String) As Object Implements IKeyedCollection.GetElementFromKey
         Return ElementIdentities.GetObjectFromKey(key)
      End Function

      Public Sub AddElement(ByVal key As String, ByVal element As T) Implements IKeyedGenericCollection(Of T).AddElement
         ' The cast to Object selects the non-generic overload; without it, the call would bind
         ' back to this one.
         AddElement(key, CType(element, Object))
      End Sub
      Public Sub AddElement(ByVal key As String, ByVal element As Object) Implements IKeyedCollection.AddElement
         ' Registering before Add leaves OnInserted nothing to do while m_ManualInsertion is set,
         ' and the Finally clears the flag even if Add throws.
         ElementIdentities.Add(New Identity.Identity(key, element))

         Try
            m_ManualInsertion = True
            Me.Add(element)
         Finally
            m_ManualInsertion = False
         End Try
      End Sub

      Public Function RemoveElement(ByVal key As String) As Boolean Implements IKeyedCollection.RemoveElement
         ' Success is judged by Count, so the result is True only when Remove actually took an
         ' element out.
         Dim countBefore As Integer = Count
         Remove(GetElementFromKey(key))
         Return Count < countBefore
      End Function

   End Class

End Namespace
