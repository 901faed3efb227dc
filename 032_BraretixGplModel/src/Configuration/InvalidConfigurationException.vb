Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Compilation

Namespace Configuration
  ''' <summary>
  ''' Represents an exception that is thrown when an invalid configuration is made.
  ''' </summary>
  <Serializable()> _
  Public Class InvalidConfigurationException
    Inherits Exception

    ''' <summary>
    ''' Defaults to Critical. Only the three-argument constructor sets another value.
    ''' </summary>
    Private m_ExceptionSeverity As ErrorSeverity = ErrorSeverity.Critical
    ''' <summary>
    ''' Gets the severity associated with the exception.
    ''' </summary>
    Public ReadOnly Property ExceptionSeverity() As ErrorSeverity
      Get
        Return m_ExceptionSeverity
      End Get
    End Property

#Region "Constructors"
    ''' <summary>
    ''' Severity is not part of the serialized data, so a deserialized instance reports Critical.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception, ByVal exceptionSeverity As ErrorSeverity)
      Me.New(message, innerException)
      m_ExceptionSeverity = exceptionSeverity
    End Sub

    ''' <summary>
    ''' Uses the default Exception message and Critical severity.
    ''' </summary>
    Public Sub New()
      ' No action needed
    End Sub
#End Region

  End Class
End Namespace
