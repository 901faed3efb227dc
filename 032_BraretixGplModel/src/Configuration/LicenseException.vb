' Declares a serializable exception that adds no members to Exception, only the four usual
' constructors, including the protected one used when deserializing.
Namespace Configuration

  <Serializable()>
  Public Class LicenseException
    Inherits Exception

    Public Sub New()

    End Sub

    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub

    Public Sub New(message As String)
      MyBase.New(message)

    End Sub

    Public Sub New(message As String, innerException As Exception)
      MyBase.New(message, innerException)


    End Sub

  End Class

End Namespace
