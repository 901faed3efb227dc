Namespace Tools
''' <summary>
''' Reprensets various tools to handle arrays with specific processing.
''' </summary>
Public NotInheritable Class ArrayTools
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Gets a range of items located into the specified array, starting from the <paramref name="startIndex"/> and copying all
    ''' other items after the index.
    ''' </summary>
    ''' <typeparam name="T">The array type.</typeparam>
    ''' <param name="array">The array that will be used to fetch the range.</param>
    ''' <param name="startIndex">The first element index of the range to copy inside the source <paramref name="array"/>.</param>
    ''' <returns>An array of type T[] containing a range of value type T.</returns>
    Public Shared Function GetRange(Of T)(array() As T, startIndex As Integer) As T()
        Return ArrayTools.GetRange(Of T)(array, startIndex, array.Length - startIndex)
    End Function

    ''' <summary>
    ''' Gets a range of items located into the specified array, starting from the <paramref name="startIndex"/> and copying
    ''' the specified number of items after the index.
    ''' </summary>
    ''' <typeparam name="T">The array type.</typeparam>
    ''' <param name="array">The array that will be used to fetch the range.</param>
    ''' <param name="startIndex">The first element index of the range to copy inside the source <paramref name="array"/>.</param>
    ''' <param name="length">The number of items to copy.</param>
    ''' <returns>An array of type T[] containing a range of value type T.</returns>
    ''' <exception cref="System.ArgumentException"></exception>
    Public Shared Function GetRange(Of T)(array() As T, startIndex As Integer, length As Integer) As T()
        If startIndex < 0 Then
            Throw New ArgumentException("startIdex must be greater than 0.", "startIndex")
        ElseIf startIndex >= array.Length Then
            Throw New ArgumentException("startIndex cannot be greater that the array length.", "startIndex")
        ElseIf length < 0 Then
            Throw New ArgumentException("length must be greater than 0.", "length")
        ElseIf startIndex + length > array.Length Then
            Throw New ArgumentException("The specified length goes outside of the bounds of the array.", "length")
        End If
        Dim result(length - 1) As T
        System.Array.Copy(array, startIndex, result, 0, length)
        Return result
    End Function
    ''' <summary>
    ''' Converts the specified byte array into a flat string representation.
    ''' </summary>
    ''' <param name="array">The array to convert to string.</param>
    ''' <returns>A string representing the array content as one long string.</returns>
    Public Shared Function ConvertByteArrayToString(array() As Byte) As String
        Return ArrayTools.ConvertByteArrayToString(array, "", 16)
    End Function
    ''' <summary>
    ''' Converts the specified byte array into a string representation.
    ''' </summary>
    ''' <param name="array">The array to convert to string.</param>
    ''' <param name="separator">A string used as separator between each items of the <paramref name="array"/>.</param>
    ''' <returns>A string representing the array content.</returns>
    Public Shared Function ConvertByteArrayToString(array() As Byte, separator As String) As String
        Return ArrayTools.ConvertByteArrayToString(array, separator, 16)
    End Function
    ''' <summary>
    ''' Converts the specified byte array into a string representation using the specified base.
    ''' </summary>
    ''' <param name="array">The array to convert to string.</param>
    ''' <param name="separator">A string used as separator between each items of the <paramref name="array"/>. Only works when <paramref name="separator"/> is not provided
    ''' and that the specified base is in binary form.</param>
    ''' <param name="toBase">The base to use when converting the Byte into the string representation. This will help to determine a padding method to keep the
    ''' string representation clear.</param>
    ''' <returns>A string representing the array content.</returns>
    ''' <exception cref="T:System.ArgumentException">Appends when toBase is not 16 and separator is not specified.</exception>
    Public Shared Function ConvertByteArrayToString(array() As Byte, separator As String, toBase As Integer) As String
        If String.IsNullOrEmpty(separator) AndAlso toBase <> 16 Then
            Throw New ArgumentException("The separator must be specified when using a base other than 16.")
        End If
        Dim result As String = String.Empty
        For i As Integer = 0 To array.Length - 1
            Dim s As String = Convert.ToString(array(i), toBase).ToUpper
            If array.Length > 1 AndAlso toBase = 2 Then
                s = s.PadLeft(8, "0")
            ElseIf array.Length > 1 AndAlso toBase = 16 Then
                s = s.PadLeft(2, "0")
            End If
            result += s
            If i < array.Length - 1 Then
                result += separator
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Converts a flat string representation insert into an array to the proper <see cref="Byte"/>() representation.
    ''' </summary>
    ''' <param name="byteString">The string representation of the array content. This must be a list of two characters in respect to the base
    ''' defined by the default value of <paramref name="fromBase"/>, 16.</param>
    ''' <returns>The array representation of the byteString.</returns>
    ''' <remarks>The string representation will be consider as a sequence of hexadecimal character representing one byte everytime.
    ''' This means in case of an odd <paramref name="byteString"/> length, the first character will be padded with zero to respect pre-mentioned rule.</remarks>
    Public Shared Function ConvertStringToByteArray(byteString As String) As Byte()
        Return ArrayTools.ConvertStringToByteArray(byteString, "", 16)
    End Function
    ''' <summary>
    ''' Converts a string representation insert into an array to the proper <see cref="Byte"/>() representation.
    ''' </summary>
    ''' <param name="byteString">The string representation of the array content.</param>
    ''' <param name="separator">The string separator used to separate
    ''' each item.</param>
    ''' <returns>The array representation of the byteString.</returns>
    Public Shared Function ConvertStringToByteArray(byteString As String, separator As String) As Byte()
        Return ArrayTools.ConvertStringToByteArray(byteString, separator, 16)
    End Function
    ''' <summary>
    ''' Converts a string representation insert into an array to the proper <see cref="Byte"/>() representation.
    ''' </summary>
    ''' <param name="byteString">The string representation of the array content.</param>
    ''' <param name="separator">The string separator used to separate
    ''' each item.</param>
    ''' <param name="fromBase">The base to convert the string to the Byte array. When the base is not 16 and <paramref name="separator"/>
    ''' is not provided, an exception will be thrown instead.</param>
    ''' <returns>The array representation of the byteString.</returns>
    ''' <exception cref="ArgumentException">If a <paramref name="fromBase"/> is other than 16 and <paramref name="separator"/> is not specified.</exception>
    Public Shared Function ConvertStringToByteArray(byteString As String, separator As String, fromBase As Integer) As Byte()
        If String.IsNullOrEmpty(separator) AndAlso fromBase <> 16 Then
            Throw New ArgumentException("The separator must be specified when using a base other than 16.")
        End If
        Dim array() As String
        If String.IsNullOrEmpty(separator) Then
            byteString = byteString.PadLeft(byteString.Length + byteString.Length Mod 2, "0")
            ReDim array(byteString.Length / 2 - 1)
            For i As Integer = 0 To byteString.Length - 1 Step 2
                array(i / 2) = byteString.Substring(i, 2)
            Next
        Else
            array = byteString.Split(New String() {separator}, StringSplitOptions.RemoveEmptyEntries)
        End If

        Dim result(array.Length - 1) As Byte
        For i As Integer = 0 To array.Length - 1
            result(i) = Convert.ToByte(array(i), fromBase)
        Next
        Return result
    End Function

#Region "Sorting"
    ''' <summary>
    ''' Sorts the elements in an entire one-dimensional <see cref="T:System.Array"/> using the specified <see cref="T:System.Comparison`1"/>.
    ''' </summary>
    ''' 
    ''' <param name="elements">The one-dimensional <see cref="T:System.Array"/> to sort.</param><param name="comparison">The <see cref="T:System.Comparison`1"/> to use when comparing elements.</param><exception cref="ArgumentNullException">comparison is null or <paramref name="elements"/> is null.</exception><exception cref="ArgumentException">The implementation of <paramref name="comparison"/> caused an error during the sort. For example, <paramref name="comparison"/> might not return 0 when comparing an item with itself.</exception><typeparam name="T">Represents the type of elements in the <see cref="T:System.Array"/>.</typeparam>
    ''' <filterpriority>1</filterpriority>
    Public Shared Sub QuickSort(Of T)(elements As T(), comparison As Comparison(Of T))
        ArrayTools.QuickSort(Of T)(elements, 0, elements.Length, New ComparisonComparer(Of T)(comparison))
    End Sub

    ''' <summary>
    ''' Sorts the elements in a one-dimensional <see cref="T:System.Array"/> using the specified <see cref="T:System.Collections.Generic.IComparer`1"/>.
    ''' </summary>
    ''' 
    ''' <param name="elements">The one-dimensional <see cref="T:System.Array"/> to sort.</param><param name="comparer">The <see cref="T:System.Collections.Generic.IComparer`1"/> implementation to use when comparing elements, or null to use the default <see cref="P:System.Collections.Generic.Comparer`1.Default"/> comparer.</param><exception cref="ArgumentNullException">elements is null.</exception><exception cref="ArgumentException">The implementation of <paramref name="comparer"/> caused an error during the sort. For example, <paramref name="comparer"/> might not return 0 when comparing an item with itself.</exception><typeparam name="T">The type of the elements of <paramref name="elements"/>.</typeparam>
    Public Shared Sub QuickSort(Of T)(elements As T(), comparer As IComparer(Of T))
        ArrayTools.QuickSort(Of T)(elements, 0, elements.Length, comparer)
    End Sub

    ''' <summary>
    ''' Sorts the specified range of the elements in a one-dimensional <see cref="T:System.Array"/> using the specified <see cref="T:System.Collections.Generic.IComparer`1"/>.
    ''' </summary>
    ''' 
    ''' <param name="elements">The one-dimensional <see cref="T:System.Array"/> to sort.</param><param name="index">The zero-based starting index of the range to sort.</param><param name="length">The number of elements in the range to sort.</param><param name="comparison">The <see cref="T:System.Comparison`1"/> to use when comparing elements.</param><exception cref="ArgumentNullException">comparison is null or <paramref name="elements"/> is null and <paramref name="index"/> and <paramref name="length"/> is not 0.</exception><exception cref="ArgumentException">length is less than 0.<paramref name="comparison"/> is null.<paramref name="comparison"/> caused an error during the sort. For example, <paramref name="comparison"/> might not return 0 when comparing an item with itself.<paramref name="index"/> and <paramref name="length"/> do not specify a valid range in <paramref name="elements"/>.The implementation of the <paramref name="comparison"/> caused an error during the sort.</exception><exception cref="ArgumentOutOfRangeException">index is less than 0.length is less than 0.</exception>
    Public Shared Sub QuickSort(Of T)(elements As T(), index As Integer, length As Integer, comparison As Comparison(Of T))
        ArrayTools.QuickSort(Of T)(elements, index, length, New ComparisonComparer(Of T)(comparison))
    End Sub

    ''' <summary>
    ''' Sorts the specified range of the elements in a one-dimensional <see cref="T:System.Array"/> using the specified <see cref="T:System.Collections.Generic.IComparer`1"/>.
    ''' </summary>
    ''' 
    ''' <param name="elements">The one-dimensional <see cref="T:System.Array"/> to sort.</param><param name="index">The zero-based starting index of the range to sort.</param><param name="length">The number of elements in the range to sort.</param><param name="comparer">The <see cref="T:System.Collections.Generic.IComparer`1"/> implementation to use when comparing elements, or null to use the default <see cref="P:System.Collections.Generic.Comparer`1.Default"/> implementation of <see cref="T:System.Collections.Generic.IComparer`1"/> for the type of element.</param><exception cref="ArgumentNullException">elements is null and <paramref name="index"/> and <paramref name="length"/> is not 0.</exception><exception cref="ArgumentException">length is less than 0.<paramref name="comparer"/> caused an error during the sort. For example, <paramref name="comparer"/> might not return 0 when comparing an item with itself.<paramref name="index"/> and <paramref name="length"/> do not specify a valid range in <paramref name="elements"/>.The implementation of the <paramref name="comparer"/> caused an error during the sort.</exception><exception cref="ArgumentOutOfRangeException">index is less than 0.length is less than 0.</exception><typeparam name="T">The type of the elements of <paramref name="elements"/>.</typeparam>
    ''' <filterpriority>1</filterpriority>
    Public Shared Sub QuickSort(Of T)(elements As T(), index As Integer, length As Integer, comparer As IComparer(Of T))
        If elements Is Nothing OrElse Not (elements.Length <> 0) OrElse length = 0 Then
            Return
        End If
        If comparer Is Nothing Then
            comparer = System.Collections.Generic.Comparer(Of T).Default
        End If
        ArrayTools.InternalQuickSort(Of T)(elements, index, index + (length - 1), comparer)
    End Sub

    Private Shared Sub InternalQuickSort(Of T)(elements As T(), left As Integer, right As Integer, comparer As IComparer(Of T))
        Do
            Dim i As Integer = left
            Dim j As Integer = right
            Dim index As Integer = i + ((j - i) >> 1)
            ArrayTools.SwapIfGreaterWithItems(Of T)(elements, comparer, i, index)
            ArrayTools.SwapIfGreaterWithItems(Of T)(elements, comparer, i, j)
            ArrayTools.SwapIfGreaterWithItems(Of T)(elements, comparer, index, j)
            Dim pivot As T = elements(index)
            Do
                While comparer.Compare(elements(i), pivot) < 0
                    i += 1
                End While
                While comparer.Compare(pivot, elements(j)) < 0
                    j -= 1
                End While
                If i > j Then
                    Exit Do
                End If
                If i < j Then
                    Dim obj As T = elements(i)
                    elements(i) = elements(j)
                    elements(j) = obj
                End If
                i += 1
                j -= 1
            Loop While i <= j
            If j - left <= right - i Then
                If left < j Then
                    ArrayTools.InternalQuickSort(Of T)(elements, left, j, comparer)
                End If
                left = i
            Else
                If i < right Then
                    ArrayTools.InternalQuickSort(Of T)(elements, i, right, comparer)
                End If
                right = j
            End If
        Loop While left < right
    End Sub

    Private Shared Sub SwapIfGreaterWithItems(Of T)(elements As T(), comparer As IComparer(Of T), a As Integer, b As Integer)
        If a <> b AndAlso comparer.Compare(elements(a), elements(b)) > 0 Then
            Dim obj As T = elements(a)
            elements(a) = elements(b)
            elements(b) = obj
        End If
    End Sub
#End Region
End Class
End Namespace
