''' <summary>
''' Named integer constants the actions compare counts and indexes with.
''' </summary>
Friend NotInheritable Class NumericConstants
    Public Const INT_0 As Integer = 0
    Public Const INT_1 As Integer = 1
End Class
