' Snapshot of a current count out of a total, set only by the constructor, with a derived
' percentage and an equality check that handles Nothing.
Namespace Workers
  Public Class ProgressInfo
    Private _Current As Integer
    Private _Total As Integer

    Public ReadOnly Property Current As Integer
      Get
        Return _Current
      End Get
    End Property
    Public ReadOnly Property Total As Integer
      Get
        Return _Total
      End Get
    End Property

    Public ReadOnly Property Percentage As Double
      Get
        ' A zero total yields 0 instead of dividing by zero. Otherwise "/" divides as floating
        ' point, so 1 of 3 gives 33.33, and a Current above Total gives more than 100.
        If (Total = 0) Then
          Return 0
        Else
          Return (Current / Total) * 100
        End If
      End Get
    End Property

    Public Sub New(current As Integer, total As Integer)
      _Current = current
      _Total = total
    End Sub

    ''' <summary>
    ''' Two Nothing values count as equal and a single Nothing as unequal; otherwise only Current
    ''' and Total are compared.
    ''' </summary>
    Public Shared Function AreEqual(progress1 As ProgressInfo, progress2 As ProgressInfo) As Boolean
      If progress1 Is Nothing AndAlso progress2 Is Nothing Then
        Return True
      End If
      If progress1 IsNot Nothing AndAlso progress2 IsNot Nothing Then
        Return progress1.Current = progress2.Current AndAlso progress1.Total = progress2.Total
      Else
        Return False
      End If
    End Function
  End Class
End Namespace
