Imports Microsoft.VisualBasic.ApplicationServices

Namespace Runtime

  ''' <summary>
  ''' Represents a helper class that provides information about the application, such as the name of the company and the application 
  ''' </summary>
  ''' <remarks></remarks>
  Public Class ApplicationInformation

#Region " Fields "

    Private Shared m_ApplicationName As String
    Private Shared m_CompanyName As String
    Private Shared m_ShortCompanyName As String

#End Region

#Region " Methods "

#Region " Properties "

    ''' <summary>
    ''' Gets or sets the name of the application.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Shared Property ApplicationName() As String
      Get
        ' This fallback is not cached. Setting the name to Nothing or empty restores the assembly
        ' name.
        If String.IsNullOrEmpty(m_ApplicationName) Then
          Return My.Application.Info.AssemblyName
        Else
          Return m_ApplicationName
        End If
      End Get
      Set(ByVal value As String)
        m_ApplicationName = value
      End Set
    End Property
    Public Shared Property CompanyName() As String
      Get
        If String.IsNullOrEmpty(m_CompanyName) Then
          ' The company name is cached on first read. Later changes to the assembly info are not
          ' picked up.
          m_CompanyName = My.Application.Info.CompanyName
        End If
        Return m_CompanyName
      End Get
      Set(ByVal value As String)
        m_CompanyName = value
      End Set
    End Property
    Public Shared Property ShortCompanyName() As String
      Get
        If String.IsNullOrEmpty(m_ShortCompanyName) Then
          ' This falls back to the full company name, not to a shortened form.
          m_ShortCompanyName = My.Application.Info.CompanyName
        End If
        Return m_ShortCompanyName
      End Get
      Set(ByVal value As String)
        m_ShortCompanyName = value
      End Set
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' All members are shared. The constructor is protected so the class can only be subclassed,
    ''' not created directly.
    ''' </summary>
    Protected Sub New()
    End Sub

#End Region

#End Region

  End Class

End Namespace
