Namespace Configuration
  ''' <summary>
  ''' Represents the context of a specific resource manipulation.
  ''' </summary>
  Public Class ResourceEventArgs
    Inherits EventArgs

#Region "Members"
    ''' <summary>
    ''' Both values are set only by the constructor and have no setters.
    ''' </summary>
    Private m_Resource As ResourceUsageInfo
    Private m_Context As ResourceEventContext
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the associated resource.
    ''' </summary>
    Public ReadOnly Property Resource() As ResourceUsageInfo
      Get
        Return m_Resource
      End Get
    End Property
    ''' <summary>
    ''' Gets the used <see cref="ResourceEventContext"/>.
    ''' </summary>
    Public ReadOnly Property Context() As ResourceEventContext
      Get
        Return m_Context
      End Get
    End Property
#End Region

    ''' <summary>
    ''' Stores the resource by reference, so handlers see later changes made to it.
    ''' </summary>
    Public Sub New(ByVal resource As ResourceUsageInfo, ByVal context As ResourceEventContext)
      m_Resource = resource
      m_Context = context
    End Sub
  End Class
End Namespace
