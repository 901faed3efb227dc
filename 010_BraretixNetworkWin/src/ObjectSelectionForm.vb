Imports Braretix.Shared.Collections

''' <summary>
''' Selectionform that displays as list of objects.
''' Implements the <see cref="GenericSelectionForm" />
''' </summary>
''' <seealso cref="GenericSelectionForm" />
Public Class ObjectSelectionForm
  Inherits GenericSelectionForm

#Region "Fields"
  ''' <summary>
  ''' The same list instance serves as the selectable objects. It is Nothing until Objects is set.
  ''' </summary>
  Private m_Objects As List(Of Object)

#End Region

#Region "Properties"
  ''' <summary>
  ''' Gets the selectable objects.
  ''' </summary>
  ''' <value>The selectable objects.</value>
  Protected Overrides ReadOnly Property SelectableObjects() As IList(Of Object)
    Get
      ' Returns the live list, so changes made through Objects show up here.
      Return m_Objects
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets the objects.
  ''' </summary>
  ''' <value>The objects.</value>
  Public Property Objects() As List(Of Object)
    Get
      Return m_Objects
    End Get
    Set(ByVal value As List(Of Object))
      m_Objects = value
    End Set
  End Property
#End Region

#Region "Events"

#End Region

#Region "Methods"
#End Region

#Region "Initialization"
  Public Sub New()

  End Sub
#End Region

End Class
