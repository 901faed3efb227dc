Imports Braretix.Shared.Collections

Namespace Configuration.IP.SmartSense
  ''' <summary>
  ''' Represents a collection of <see cref="ISmartSenseGroupDefinitionUser"/>.
  ''' </summary>
  <Serializable>
  Public Class SmartSenseGroupDefinitionUserCollection
    Inherits PowerList(Of ISmartSenseGroupDefinitionUser)

    Private m_GroupDefinition As SmartSenseGroupDefinition

    ''' <summary>
    ''' Gets the <see cref="SmartSenseGroupDefinition"/> associated to this collection.
    ''' </summary>
    Public ReadOnly Property GroupDefinition As SmartSenseGroupDefinition
      Get
        Return m_GroupDefinition
      End Get
    End Property

    Public Sub New(groupDefinition As SmartSenseGroupDefinition)
      MyBase.New()
      Me.m_GroupDefinition = groupDefinition
    End Sub

  End Class
End Namespace
