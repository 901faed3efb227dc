''' <summary>
''' Serialization of a BitString: the values as numbers joined by semicolons, the form the
''' deserialization constructor reads back.
''' </summary>
Partial Public Class BitString(Of T As Structure)

   Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
      info.AddValue("Values", String.Join(";", Me.Select(Function(value) CStr(Convert.ToInt64(value)))))
   End Sub

End Class
