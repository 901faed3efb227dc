Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json.Linq

Namespace Json

   ''' <summary>
   ''' Take the results of a single diff resulting from a comparison method and stores the details about the two JSON
   ''' tokens being compared.
   ''' </summary>
   Public Class JsonDiff
      ' -- Ctor --

      Public Sub New(actual As JToken, expected As JToken, type As JsonDiffType)
         Me.New(actual, expected, type, Nothing)
      End Sub

      ''' <summary>
      ''' innerDiffs may be Nothing, which leaves InnerDiffs empty. Otherwise its items are copied
      ''' into this diff's own collection, so later changes to that sequence do not affect it.
      ''' </summary>
      Public Sub New(actual As JToken, expected As JToken, diffType As JsonDiffType, innerDiffs As IEnumerable(Of JsonDiff))
         _Actual = actual
         _Expected = expected
         _DiffType = diffType

         If innerDiffs IsNot Nothing Then
            Me.InnerDiffs.AddRange(innerDiffs)
         End If
      End Sub

      ' -- Properties --

      Public ReadOnly Property InnerDiffs As JsonDiffCollection = New JsonDiffCollection

      Public ReadOnly Property Actual As JToken

      Public ReadOnly Property Expected As JToken

      Public ReadOnly Property DiffType As JsonDiffType

   End Class

   Public Class JsonDiffCollection
      Inherits List(Of JsonDiff)

      Public Sub New()
         MyBase.New
      End Sub

      Public Sub New(items As IEnumerable(Of JsonDiff))
         MyBase.new(items)
      End Sub

   End Class

End Namespace
