' Collection of IPort that turns on the legacy sort algorithm in every constructor, including the
' deserialization one, so loaded collections sort like new ones.
Namespace Shapes.Blocks
<Serializable()> _
Public Class PortCollection
   Inherits GenericPortCollection(Of IPort)

   Public Sub New()
      Me.New(False)
      UseLegacySortAlgorithm = True
   End Sub

   Public Sub New(ByVal isUnBound As Boolean)
      MyBase.New(isUnBound)
      UseLegacySortAlgorithm = True
   End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        UseLegacySortAlgorithm = True
    End Sub
End Class
End Namespace
