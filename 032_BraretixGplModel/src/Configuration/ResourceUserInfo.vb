Namespace Configuration
  ''' <summary>
  ''' Represents an abstract layer for a resource user.
  ''' </summary>
  Public Class ResourceUserInfo

#Region "Members"
    Private m_User As IResourceUser
    Private m_UserIndex As Integer
    ''' <summary>
    ''' Only the Friend constructor can set this. Instances created through the public constructor
    ''' are never temporary.
    ''' </summary>
    Private m_IsTemporary As Boolean
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the resource user.
    ''' </summary>
    Public ReadOnly Property User() As IResourceUser
      Get
        Return m_User
      End Get
    End Property
    ''' <summary>
    ''' Gets the index of the resource user.
    ''' </summary>
    Public ReadOnly Property UserIndex() As Integer
      Get
        Return m_UserIndex
      End Get
    End Property
    ''' <summary>
    ''' Gets a Boolean value indicating if the resource used is a temporary resource. 
    ''' </summary>
    Friend ReadOnly Property IsTemporary() As Boolean
      Get
        Return Me.m_IsTemporary
      End Get
    End Property
#End Region

    ''' <summary>
    ''' Public callers always get a non-temporary user.
    ''' </summary>
    Public Sub New(ByVal user As IResourceUser, ByVal userIndex As Integer)
      m_User = user
      m_UserIndex = userIndex
    End Sub

    ''' <summary>
    ''' Creates a new instance of the <see cref="ResourceUserInfo"/> class.
    ''' </summary>
    ''' <param name="isTemporary">If True, the resource owner will accept temporary resources</param>
    Friend Sub New(ByVal user As IResourceUser, ByVal userIndex As Integer, ByVal isTemporary As Boolean)
      m_User = user
      m_UserIndex = userIndex
      m_IsTemporary = isTemporary
    End Sub
  End Class
End Namespace
