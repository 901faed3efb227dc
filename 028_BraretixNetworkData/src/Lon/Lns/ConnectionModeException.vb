' Provides a NetworkException subtype with the standard exception constructors, each forwarding to
' the base class.
Imports Braretix.Shared.Exceptions
Imports System.Runtime.Serialization

Namespace Lon.Lns
  <Serializable()>
  Public Class ConnectionModeException
    Inherits NetworkException

#Region "Constructors"

    Public Sub New()
    End Sub

    Public Sub New(message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
      MyBase.New(message, innerException)
    End Sub

    ''' <summary>
    ''' Rebuilds the exception from serialized data, which the Serializable attribute relies on.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region


  End Class
End Namespace
