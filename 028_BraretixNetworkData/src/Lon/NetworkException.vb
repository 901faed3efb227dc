' Exception type for network failures, with the standard constructors, including the serialization
' one, so it can be serialized.
Namespace Lon
<Serializable()>
Public Class NetworkException
	Inherits Exception

	Public Sub New()
	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

	Public Sub New(ByVal message As String, ByVal innerException As Exception)
		MyBase.New(message, innerException)
	End Sub

	Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
		MyBase.New(info, context)
	End Sub
End Class
End Namespace
