Imports System.Runtime.Serialization

Namespace Configuration
  ''' <summary>
  ''' Represents an exception that is thrown when there is not enough resources 
  ''' remaining for a specific resource type.
  ''' </summary>
  <Serializable()>
  Public Class NoMoreResourceAvailableException
    Inherits ApplicationException

#Region "Members"
    ''' <summary>
    ''' Nothing when built with the parameterless or deserialization constructor.
    ''' </summary>
    Private m_ResourceType As Type
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the resource type associated to the exception.
    ''' </summary>
    Public ReadOnly Property ResourceType() As Type
      Get
        Return m_ResourceType
      End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
      ' No code needed
    End Sub

    ''' <summary>
    ''' The resource type is not read back here, so ResourceType is Nothing after deserialization.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' resourceType identifies which resource type ran out.
    ''' </summary>
    Public Sub New(ByVal resourceType As Type, ByVal message As String)
      MyBase.New(message)
      m_ResourceType = resourceType
    End Sub

    Public Sub New(ByVal resourceType As Type, ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
      m_ResourceType = resourceType
    End Sub
#End Region

  End Class
End Namespace
