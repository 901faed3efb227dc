' Converts configuration-property raw bytes to and from lowercase hex text, two digits per byte,
' joining several values with a delimiter that defaults to ";". The overloads take the elements of
' one property or a list of properties. Deserialize splits the text and requires exactly one piece
' per target. ConvertByteArrayToHexString and ConvertHexStringToByteArray are also used directly
' by resources to persist single values.
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Unbound
Namespace Configuration.NeuronChip

Public NotInheritable Class NeuronChipSerializer

    Private Const DefaultDelimeter As String = ";"

    ''' <summary>
    ''' Private constructor: the class only exposes shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Serialize(ByVal cp As UnboundConfigurationProperty, ByVal delimeter As String) As String
        Dim res As String = String.Empty
        ' A null property or one with no elements is rejected instead of producing an empty
        ' string.
        If cp Is Nothing OrElse cp.Elements.Count = 0 Then
            Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipSerializer_Serialize_CannotSerializeCP, "cp")
        Else
            For i As Integer = 0 To cp.Elements.Count - 1
                res &= ConvertByteArrayToHexString(CType(cp.Elements(i), ILonDataObject).RawValue)
                res &= delimeter
            Next
            ' The trailing delimiter added by the loop is cut off, for example elements 01 and a0
            ' 05 give "01;a005".
            If res.Length > 0 Then
                res = res.Substring(0, res.Length - Len(delimeter))
            End If
        End If
        Return res
    End Function

    Public Shared Function Serialize(ByVal cp As UnboundConfigurationProperty) As String
        Return Serialize(cp, DefaultDelimeter)
    End Function

    Public Shared Function Serialize(ByVal cps As List(Of UnboundConfigurationProperty), ByVal delimeter As String) As String
        Dim res As String = String.Empty
        If cps Is Nothing OrElse cps.Count = 0 Then
            Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipSerializer_Serialize_CannotSerializeArrayCP, "cps")
        Else
            For i As Integer = 0 To cps.Count - 1
                res &= ConvertByteArrayToHexString(cps(i).RawValue)
                res &= delimeter
            Next
            If res.Length > 0 Then
                res = res.Substring(0, res.Length - Len(delimeter))
            End If
        End If

        Return res
    End Function

    Public Shared Function Serialize(ByVal cps As List(Of UnboundConfigurationProperty)) As String
        Return Serialize(cps, DefaultDelimeter)
    End Function

    Public Shared Sub Deserialize(ByVal cp As UnboundConfigurationProperty, ByVal serializedValues As String, ByVal delimeter As String)
        If cp Is Nothing OrElse cp.Elements.Count = 0 Then
            Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipSerializer_Deserialize_CannotDeserializeCP, "cp")
        Else
            Dim values() As String = Split(serializedValues, delimeter)
            ' The count is checked before any element is written, so a mismatch leaves the
            ' property untouched. A bad hex piece met during the loop can still leave earlier
            ' elements already changed.
            If cp.Elements.Count <> values.Length Then
                Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipSerializer_Deserialize_CannotDeserializeValue, "serializedValues")
            End If
            For i As Integer = 0 To cp.Elements.Count - 1
                CType(cp.Elements(i), ILonDataObject).RawValue = ConvertHexStringToByteArray(values(i))
            Next
        End If
    End Sub

    Public Shared Sub Deserialize(ByVal cp As UnboundConfigurationProperty, ByVal serializedValues As String)
        Deserialize(cp, serializedValues, DefaultDelimeter)
    End Sub

    Public Shared Sub Deserialize(ByVal cps As List(Of UnboundConfigurationProperty), ByVal serializedValues As String, ByVal delimeter As String)
        If cps Is Nothing OrElse cps.Count = 0 Then
            Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipSerializer_Deserialize_ArrayCP, "cps")
        Else
            Dim values() As String = Split(serializedValues, delimeter)
            ' Same rule as for a single property: one delimited piece per list entry, checked
            ' before any write.
            If cps.Count <> values.Length Then
                Throw New ArgumentException(My.Resources.Model_Strings.NeuronChipSerializer_Deserialize_ArrayValues, "serializedValues")
            End If
            For i As Integer = 0 To cps.Count - 1
                cps(i).RawValue = ConvertHexStringToByteArray(values(i))
            Next
        End If
    End Sub

    Public Shared Sub Deserialize(ByVal cps As List(Of UnboundConfigurationProperty), ByVal serializedValues As String)
        Deserialize(cps, serializedValues, DefaultDelimeter)
    End Sub

    Public Shared Function ConvertByteArrayToHexString(ByVal bytes() As Byte) As String
        Dim res As String = String.Empty
        For Each b As Byte In bytes
            ' Convert.ToString with base 16 gives lowercase digits, and padding keeps two per
            ' byte, so 0x0A becomes "0a".
            res &= Convert.ToString(b, 16).PadLeft(2, "0"c)
        Next
        Return res
    End Function

    Public Shared Function ConvertHexStringToByteArray(ByVal hexString As String) As Byte()
        ' Starts as a zero-length array, which is what a null or empty string returns.
        Dim Res(-1) As Byte
        If String.IsNullOrEmpty(hexString) Then
            Return Res
        Else
            ' The array holds one byte per two characters, for example "01a0" gives two bytes,
            ' 0x01 and 0xA0.
            ReDim Res(CInt(Math.Ceiling(hexString.Length / 2) - 1))
            For i As Integer = 0 To Res.Length - 1
                Res(i) = Convert.ToByte(hexString.Substring(i * 2, 2), 16)
            Next
            Return Res
        End If
    End Function

End Class

End Namespace
