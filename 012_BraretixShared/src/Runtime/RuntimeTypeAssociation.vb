Namespace Runtime
''' <summary>
''' Represents an association between a primary type and its associated types.
''' </summary>
Public Class RuntimeTypeAssociation

#Region " Properties "

   Private m_Type As Type
   ''' <summary>
   ''' Gets the association primary type.
   ''' </summary>
   Public ReadOnly Property Type As Type
      Get
         Return m_Type
      End Get
   End Property

   ''' <summary>
   ''' This list is handed out live. The owning collection edits it in place when it merges or
   ''' removes types.
   ''' </summary>
   Private m_AssociatedTypes As New List(Of Type)

   ''' <summary>
   ''' Gets the types associated with the current <see cref="Type"/>.
   ''' </summary>
   ''' <returns>A <see cref="List(Of Type)"/> of types.</returns>
   Public ReadOnly Property AssociatedTypes As List(Of Type)
      Get
         Return m_AssociatedTypes
      End Get
   End Property

#End Region

#Region " Constructors "

   ''' <summary>
   ''' Creates an empty type association.
   ''' </summary>
   ''' <param name="type">The association primary type.</param>
   Public Sub New(ByVal type As Type)
      MyBase.New()

      ' Nothing is checked here; RuntimeTypeAssociationCollection rejects a null type, or null
      ' associated types, when the association is added.
      m_Type = type
   End Sub

   ''' <summary>
   ''' Creates a populated type association.
   ''' </summary>
   ''' <param name="type">The association primary type.</param>
   ''' <param name="associatedTypes">The association associated types.</param>
   Public Sub New(ByVal type As Type, ByVal associatedTypes As IEnumerable(Of Type))
      MyBase.New()

      m_Type = type
      ' AddRange copies the elements, so later changes to the source sequence do not show in this
      ' association.
      m_AssociatedTypes.AddRange(associatedTypes)
   End Sub

   ''' <summary>
   ''' Creates a populated type association.
   ''' </summary>
   ''' <param name="type">The association primary type.</param>
   ''' <param name="associatedTypes">The association associated types.</param>
   Public Sub New(ByVal type As Type, ByVal ParamArray associatedTypes As Type())
      MyBase.New()

      m_Type = type
      ' Called with no extra arguments, the ParamArray is an empty array and the association
      ' starts empty.
      m_AssociatedTypes.AddRange(associatedTypes)
   End Sub

#End Region

End Class
End Namespace
