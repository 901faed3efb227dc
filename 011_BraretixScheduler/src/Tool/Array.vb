' Small generic helpers that build arrays filled from a value or a slice of another array, and
' test whether an array holds a value.
Namespace Tool
#Region "Tools"

#Region "Array"
Friend NotInheritable Class Array

    ''' <summary>
    ''' Returns an array of length items, each set to value.
    ''' </summary>
    Public Shared Function GetArrayInitializedByValue(Of T)(length As Int32, value As T) As T()
        ' A length of 0 gives an empty array, because the upper bound is length - 1.
        Dim reponse As T() = New T(length - 1) {}
        For i As Integer = 0 To length - 1
            reponse(i) = value
        Next
        Return reponse
    End Function

    Protected Shared Property Logger() As NLog.Logger = NLog.LogManager.GetLogger(Utils.LoggerNameProvider.Model)
    ''' <summary>
    ''' Copies length items starting at offset, and offset + length must not exceed
    ''' defaultvalues.Length or Array.Copy throws. With {a,b,c,d,e}, length 3 and offset 2, the
    ''' result is {c,d,e}.
    ''' </summary>
    Public Shared Function GetArrayInitializedByArray(Of T)(length As Int32, defaultvalues As T(), offset As Int32) As T()

        Dim reponse As T() = New T(length - 1) {}
        System.Array.Copy(defaultvalues, offset, reponse, 0, length)

        Return reponse
    End Function

    ''' <summary>
    ''' A Nothing array counts as holding no values, and matching uses each item's Equals.
    ''' </summary>
    Public Shared Function IsValueInside(Of T)(values As T(), value As T) As Boolean

        If values Is Nothing Then
            Return False
        End If

        For Each itm As T In values
            If itm.Equals(value) Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
#End Region

#End Region
End Namespace
