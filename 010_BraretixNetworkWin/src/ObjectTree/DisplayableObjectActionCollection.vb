Imports Braretix.Shared.Collections

Namespace ObjectTree

  ''' <summary>
  ''' Class DisplayableObjectActionCollection.
  ''' </summary>
  Public Class DisplayableObjectActionCollection
    Inherits PowerList(Of DisplayableObjectAction)

#Region "Methods"
    ''' <summary>
    ''' Gets the [cref=DisplayableObjectAction] by key.
    ''' </summary>
    ''' <param name="key">The key.</param>
    ''' <returns>[cref=DisplayableObjectAction].</returns>
    Public Function GetActionByKey(ByVal key As String) As DisplayableObjectAction
      ' Ordinal, case-sensitive key match. The first match in current list order is returned.
      Return Me.FirstOrDefault(Function(obj) String.Equals(obj.Key, key))
    End Function

    ''' <summary>
    ''' Handles the Inserting event of the [cref=PowerList].
    ''' </summary>
    ''' <param name="index">The zero-based index at which value will be inserted.</param>
    ''' <param name="value">The value to insert into the [cref=PowerList].</param>
    ''' <returns>true if value can be inserted into the list; otherwise, false.</returns>
    Protected Overrides Function OnInserting(ByVal index As Integer, ByVal value As DisplayableObjectAction) As Boolean
      ' Keys must be unique (actions made without a key are not checked). A duplicate key throws rather than being silently skipped.
      If value.Key IsNot Nothing AndAlso Me.GetActionByKey(value.Key) IsNot Nothing Then
        Throw New ArgumentException(String.Format("DisplayableObjectAction key '{0}' already exists.", value.Key))
      End If

      Return MyBase.OnInserting(index, value)
    End Function

    ''' <summary>
    ''' Higher weight sorts first. Auto weights are spaced 1024 apart so later inserts can take a
    ''' midpoint between two neighbours.
    ''' </summary>
    Private Const DeltaWeight As Integer = 1024
    Private MaxCount As Integer = 100

    ''' <summary>
    ''' Insert a [cref=DisplayableObjectAction] into the collection before the specified actionKey.
    ''' </summary>
    ''' <param name="actionKey">The actionKey.</param>
    ''' <param name="value">The [cref=DisplayableObjectAction].</param>
    Public Sub InsertBefore(ByVal actionKey As String, ByVal value As DisplayableObjectAction)
      ' When the key is not found, the action is appended at the end.
      InsertRelativeToActionKey(actionKey, value, True)
    End Sub

    ''' <summary>
    ''' Insert a [cref=DisplayableObjectAction] into the collection after the specified actionKey.
    ''' </summary>
    ''' <param name="actionKey">The actionKey.</param>
    ''' <param name="value">The [cref=DisplayableObjectAction].</param>
    Public Sub InsertAfter(ByVal actionKey As String, ByVal value As DisplayableObjectAction)
      InsertRelativeToActionKey(actionKey, value, False)
    End Sub

    ''' <summary>
    ''' Inserts a [cref=DisplayableObjectAction] to the index of a [cref=DisplayableObjectAction] in the collection.
    ''' </summary>
    ''' <param name="actionKey">The actionKey.</param>
    ''' <param name="value">The [cref=DisplayableObjectAction].</param>
    ''' <param name="insertBefore">Indicates whether the value needs to be inserted before the [cref=DisplayableObjectAction] identified through his key.</param>
    Private Sub InsertRelativeToActionKey(ByVal actionKey As String, ByVal value As DisplayableObjectAction, ByVal insertBefore As Boolean)
      Dim index = Me.Count
      Dim action = Me.GetActionByKey(actionKey)
      If action IsNot Nothing Then
        ' The list is sorted first so the index of the reference action reflects weight order.
        Me.Sort(AddressOf OnSortActionsByWeight)
        index = Me.IndexOf(action) + If(Not insertBefore, 1, 0)
      End If

      Me.Insert(index, value)
    End Sub

    ''' <summary>
    ''' Inserts a [cref=DisplayableObjectAction] to the index of the collection.
    ''' </summary>
    ''' <param name="index">The index.</param>
    ''' <param name="value">The value.</param>
    Public Overrides Sub Insert(index As Integer, value As DisplayableObjectAction)
      ' Only a weight of zero or less is computed here. A positive weight is kept as given.
      If value.Weight <= 0 Then
        ' Select Case takes the first matching case, so inserting at 0 into an empty list goes to
        ' the append branch.
        Select Case index
          Case Me.Count
            CheckMaxCountUsage()
            If Me.Count > 0 Then
              Me.Sort(AddressOf OnSortActionsByWeight)
              ' After removals the count-based weight can reach the lowest existing weight, so
              ' the weights are spread out again first.
              If Me(Me.Count - 1).Weight <= (MaxCount - Me.Count) * DeltaWeight Then
                ReassignWeight()
              End If
            End If
            ' With MaxCount 100, the first append gets 102400 and the next gets 101376. Each
            ' append is lower, so it lands last.
            value.Weight = (MaxCount - Me.Count) * DeltaWeight
          Case 0
            Me.Sort(AddressOf OnSortActionsByWeight)
            ' Sits 1024 above the current highest weight, so it sorts first.
            value.Weight = Me(0).Weight + DeltaWeight
          Case Is < Me.Count
            CheckDeltaWeight(index)

            ' Midpoint of the two neighbours. For 102400 and 101376 this gives 101376 + 512 =
            ' 101888.
            value.Weight = Me(index).Weight + (Me(index - 1).Weight - Me(index).Weight) \ 2
        End Select

        value.CustomizedWeight = False
      End If

      MyBase.Insert(index, value)
    End Sub

    ''' <summary>
    ''' Doubling MaxCount keeps append weights positive. At 100 items, MaxCount becomes 200 and the
    ''' next append gets 102400.
    ''' </summary>
    Private Sub CheckMaxCountUsage()
      If Me.Count >= MaxCount Then
        MaxCount *= 2
        ReassignWeight()
      End If
    End Sub

    Private Sub CheckDeltaWeight(ByVal index As Integer)
      Me.Sort(AddressOf OnSortActionsByWeight)
      ' A gap below 2 leaves no integer midpoint, so the weights are spread out again first.
      If Math.Abs(Me(index - 1).Weight - Me(index).Weight) < 2 Then
        ReassignWeight()
      End If
    End Sub

    ''' <summary>
    ''' Renumbers only actions with non-customized weights, in current list order, from 1024 ×
    ''' MaxCount down in steps of 1024.
    ''' </summary>
    Private Sub ReassignWeight()
      Dim weight = DeltaWeight * MaxCount
      For Each actionElt In Me
        If Not actionElt.CustomizedWeight Then
          actionElt.Weight = weight
          actionElt.CustomizedWeight = False
          weight -= DeltaWeight
        End If
      Next
    End Sub

    Public Shadows Function Remove(ByVal key As String) As Object
      Dim action = Me.GetActionByKey(key)
      If action IsNot Nothing Then
        Return MyBase.Remove(action)
      End If

      Return False
    End Function
#End Region

#Region "Sort"
    ''' <summary>
    ''' Sorts by descending weight. Equal weights compare as 0.
    ''' </summary>
    Public Shared Function OnSortActionsByWeight(x As DisplayableObjectAction, y As DisplayableObjectAction) As Integer
      Dim weightDifference = x.Weight
      If weightDifference < y.Weight Then
        Return 1
      ElseIf weightDifference > y.Weight Then
        Return -1
      Else
        Return 0
      End If
    End Function

#End Region

#Region "Initialization"
    ''' <summary>
    ''' Initializes a new instance of the [cref=DisplayableObjectActionCollection] class.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region

  End Class

End Namespace
