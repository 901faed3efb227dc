Imports System.Security.Cryptography
Imports System.Runtime.Serialization
Imports Braretix.Network.Data
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Collections
Imports System
Imports System.Runtime.CompilerServices
Imports System.Net.Sockets

Namespace Shapes.Blocks
<Serializable()> _
Public Class BlockCollection
  Inherits PowerList(Of Block)

  '''<summary>
  '''In collections of blocks, it makes more sense to use the location of the shape in the
  '''comparison in lieu of the shape position in the collection. This is the most useful when
  '''the block collection is used as the basis for the document or composite block and used
  '''as the list of available commands.
  ''' </summary>
  Public Sub New()
    ' Set in both constructors, so the legacy sort applies whether the list is newly built or
    ' loaded.
    UseLegacySortAlgorithm = True
  End Sub

  '''<summary>
  '''For serialization purposes
  ''' </summary>
  Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    MyBase.New(info, context)
    
    ' This is set again after base deserialization so it holds on every construction path.
    UseLegacySortAlgorithm = True
  End Sub

  '''<summary>
  '''Sorts the shape collection based on the horizontal location of the shapes.
  ''' </summary>
  Public Sub SortByHorizontalLocation(ByVal ascending As Boolean)
    ' True selects the horizontal axis; ascending chooses the direction.
    Sort(New BlockLocationComparer(True, ascending))
  End Sub

  '''<summary>
  '''Sorts the shape collection based on the vertical location of the shapes.
  ''' </summary>
  Public Sub SortByVerticalLocation(ByVal ascending As Boolean)
    ' False selects the vertical axis; ascending chooses the direction.
    Sort(New BlockLocationComparer(False, ascending))
  End Sub

End Class
End Namespace
