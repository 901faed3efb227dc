Imports System.Runtime.Serialization

Namespace Properties
   ' <summary>
   ' Exception class used by collections <see cref="Braretix.Shared.Collections.ICollectionValidator" /> when the collection is validating a single element.
   ' </summary>
   <Serializable()> _
   Public Class CollectionElementValidationException
      Inherits Exception

      ''' <summary>
      ''' Collection and Element are set only by the constructors and never change afterwards.
      ''' </summary>
      Private m_Collection As IList
      ' <summary>
      ' Gets the collection that raised the exception.
      ' </summary>
      ' <value>The collection.</value>
      Public ReadOnly Property Collection() As IList
         Get
            Return Me.m_Collection
         End Get
      End Property

      Private m_Element As Object
      ' <summary>
      ' Gets the element that is assciated to the current exception.
      ' </summary>
      ' <value>The element.</value>
      Public ReadOnly Property Element() As Object
         Get
            Return Me.m_Element
         End Get
      End Property

      ' <summary>
      ' Creates a new instance of the <see cref="CollectionElementValidationException" /> class.
      ' </summary>
      ' <param name="collection">The collection that did raise the exception.</param>
      ' <param name="element">The element that is associated to the raised exception.</param>
      Public Sub New(ByVal collection As IList, ByVal element As Object)
         ' This constructor leaves the message at the base Exception default.
         Me.m_Collection = collection
         Me.m_Element = element
      End Sub

      Public Sub New(ByVal collection As IList, ByVal element As Object, ByVal message As String)
         MyBase.New(message)

         Me.m_Collection = collection
         Me.m_Element = element
      End Sub

      Public Sub New(ByVal collection As IList, ByVal element As Object, ByVal message As String, ByVal innerException As Exception)
         MyBase.New(message, innerException)

         Me.m_Collection = collection
         Me.m_Element = element
      End Sub

      ''' <summary>
      ''' Only the base Exception state is restored here, so Collection and Element are Nothing on a
      ''' deserialized instance.
      ''' </summary>
      Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
         MyBase.New(info, context)
      End Sub

   End Class
End Namespace
