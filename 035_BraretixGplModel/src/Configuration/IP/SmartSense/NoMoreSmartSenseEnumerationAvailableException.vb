Imports System
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense
  ''' <summary>
  ''' Exception class for undefined enumeration.
  ''' </summary>
  <Serializable> _
  Public Class NoMoreSmartSenseEnumerationAvailableException
    Inherits ApplicationException

    ' Public messages.
    ''' <summary>
    ''' Default exception message.
    ''' </summary>
    Public Const NoMoreSmartSenseEnumerationDefaultMessage As String = "No more enumeration available. Maximum is {0}."


    '/// <summary>
    '/// Initializes a new instance of the <see cref="NoMoreSmartSenseEnumerationAvailableException"/> class, with the default message.
    '/// </summary>
    Public Sub New()
      ' The maximum is formatted as 0, which gives "No more enumeration available. Maximum is 0."
      MyBase.New(String.Format(NoMoreSmartSenseEnumerationDefaultMessage, 0))
    End Sub


    '/// <summary>
    '/// Initializes a new instance of the <see cref="NoMoreSmartSenseEnumerationAvailableException"/> class, with the specified information and context.
    '/// </summary>
    '/// <param name="info">The serialization information.</param>
    '/// <param name="context">The streaming context.</param>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

      ' Needed so the exception, marked Serializable, can be rebuilt when it is deserialized.
      MyBase.New(info, context)
    End Sub


    '/// <summary>
    '/// Initializes a new instance of the <see cref="NoMoreSmartSenseEnumerationAvailableException"/> class, with the specified message.
    '/// </summary>
    '/// <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal message As String)
      ' An empty or Nothing message falls back to the default text with a maximum of 0.
      MyBase.New(If(String.IsNullOrEmpty(message), String.Format(NoMoreSmartSenseEnumerationDefaultMessage, 0), message))
    End Sub


    '/// <summary>
    '/// Initializes a new instance of the <see cref="NoMoreSmartSenseEnumerationAvailableException"/> class, with the specified message and inner exception.
    '/// </summary>
    '/// <param name="message">The error message that explains the reason for the exception.</param>
    '/// <param name="innerException">The exception that is the cause of the current exception. If the <paramref name="innerException" /> 
    '/// parameter is not a <see langword="null" /> reference, the current exception is raised in a catch block that handles the inner exception.</param>
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
      ' Unlike the single-argument constructor, this passes an empty or Nothing message on
      ' unchanged.
      MyBase.New(message, innerException)
    End Sub

  End Class
End Namespace
