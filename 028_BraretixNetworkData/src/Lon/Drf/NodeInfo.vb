Namespace Lon.Drf
''' <summary>
''' Represents an information node.
''' </summary>
Public Class NodeInfo
  Implements ICloneable

#Region "Private Fields"

  ''' <summary>
  ''' Source of ProgramId. When it is Nothing, the node reports ProgramIdInfo.Empty.
  ''' </summary>
  Private m_TypeFile As TypeFile
  Private m_Type As NodeType
  Private m_Offset As Integer
  Private m_Size As Integer
  Private m_Name As String
  ''' <summary>
  ''' Each index pairs with the scope of the same kind. Units and Comment treat an index of zero or
  ''' less as absent and return an empty string without a lookup.
  ''' </summary>
  Private m_LangNameIndex, m_LangUnitIndex, m_LangCommentIndex As Integer
  Private m_LangNameScope, m_LangUnitScope, m_LangCommentScope As Integer
  ''' <summary>
  ''' Setters are Friend, so only code in this assembly fills these values. Outside callers can only
  ''' read them.
  ''' </summary>
  Private m_TypeIndex As Integer

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Creates a new instance of the <see cref="NodeInfo"/> class.
  ''' </summary>
  Public Sub New()
  End Sub

#End Region

#Region "Public Properties"

  ''' <summary>
  ''' Gets the type file in which the node is defined.
  ''' </summary>
  Public Overridable Property TypeFile As TypeFile
    Get
      Return m_TypeFile
    End Get
    Friend Set(value As TypeFile)
      m_TypeFile = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the program object the current object belongs to.
  ''' </summary>
  Public Overridable ReadOnly Property ProgramId As ProgramIdInfo
    Get
      If TypeFile IsNot Nothing Then Return TypeFile.ProgramId
      Return ProgramIdInfo.Empty
    End Get
  End Property

  ''' <summary>
  ''' Gets the type of the node.
  ''' </summary>
  Public Overridable Property Type As NodeType
    Get
      Return m_Type
    End Get
    Friend Set(value As NodeType)
      m_Type = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the offset in the node in the parent's structure.
  ''' </summary>
  Public Overridable Property Offset As Integer
    Get
      Return m_Offset
    End Get
    Friend Set(value As Integer)
      m_Offset = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the size of the node in the parent's structure.
  ''' </summary>
  Public Overridable Property Size As Integer
    Get
      Return m_Size
    End Get
    Friend Set(value As Integer)
      m_Size = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the name of the node.
  ''' </summary>
  Public Overridable Property Name As String
    Get
      Return m_Name
    End Get
    Friend Set(value As String)
      m_Name = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the language index of the node name in the language files, if any.
  ''' </summary>
  Public Overridable Property LangNameIndex As Integer
    Get
      Return m_LangNameIndex
    End Get
    Friend Set(value As Integer)
      m_LangNameIndex = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the language scope of the node name in the language files, if any.
  ''' </summary>
  Public Overridable Property LangNameScope As Integer
    Get
      Return m_LangNameScope
    End Get
    Friend Set(value As Integer)
      m_LangNameScope = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the language index of the node unit in the language files, if any.
  ''' </summary>
  Public Overridable Property LangUnitIndex As Integer
    Get
      Return m_LangUnitIndex
    End Get
    Friend Set(value As Integer)
      m_LangUnitIndex = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the language scope of the node unit in the language files, if any.
  ''' </summary>
  Public Overridable Property LangUnitScope As Integer
    Get
      Return m_LangUnitScope
    End Get
    Friend Set(value As Integer)
      m_LangUnitScope = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the language index of the node comment in the language files, if any.
  ''' </summary>
  Public Overridable Property LangCommentIndex As Integer
    Get
      Return m_LangCommentIndex
    End Get
    Friend Set(value As Integer)
      m_LangCommentIndex = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the language scope of the node comment in the language files, if any.
  ''' </summary>
  Public Overridable Property LangCommentScope As Integer
    Get
      Return m_LangCommentScope
    End Get
    Friend Set(value As Integer)
      m_LangCommentScope = value
    End Set
  End Property

  ''' <summary>
  ''' Gets the unit for the node.
  ''' </summary>
  Public Overridable ReadOnly Property Units As String
    Get
      If m_LangUnitIndex <= 0 Then Return String.Empty
      ' The resource string is looked up on every read; nothing is cached here.
      Return DrfManager.GetResourceString(m_LangUnitScope, Me.ProgramId, m_LangUnitIndex)
    End Get
  End Property

  ''' <summary>
  ''' Gets the comment for the node.
  ''' </summary>
  Public Overridable ReadOnly Property Comment As String
    Get
      If m_LangCommentIndex <= 0 Then Return String.Empty
      Return DrfManager.GetResourceString(m_LangCommentScope, Me.ProgramId, m_LangCommentIndex)
    End Get
  End Property

  ''' <summary>
  ''' Gets the index of the type if the node is declared using a type.
  ''' </summary>
  Public Overridable Property TypeIndex As Integer
    Get
      Return m_TypeIndex
    End Get
    Friend Set(value As Integer)
      m_TypeIndex = value
    End Set
  End Property

  ''' <summary>
  ''' Gets a value that indicates whether the node is a signed type or not.
  ''' </summary>
  Public Overridable ReadOnly Property Signed As Boolean
    Get
      Select Case Me.Type
        ' Enumeration counts as signed, which matches EnumTreeNode writing negative indices in
        ' two's complement. Any type not listed here is reported as unsigned.
        Case NodeType.SignedChar, NodeType.SignedLong, NodeType.SignedQuad, NodeType.SignedShort, NodeType.Float, NodeType.S24, NodeType.Enumeration
          Return True
        Case Else
          Return False
      End Select

    End Get
  End Property

#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Clones the current instance of the <see cref="NodeInfo"/> class.
  ''' </summary>
  ''' <returns>A clone of the current instance of the <see cref="NodeInfo"/> class.</returns>
  Public Function Clone() As NodeInfo
    ' Integer and String fields are copied by value, so later Friend writes on either instance
    ' never show in the other. Only m_TypeFile is a shared reference.
    Dim nodeClone As New NodeInfo()

    ' Note, the File property is shared between clones...
    nodeClone.m_TypeFile = Me.m_TypeFile
    ' ...while all other properties are copied
    nodeClone.m_Type = Me.m_Type
    nodeClone.m_Offset = Me.m_Offset
    nodeClone.m_Size = Me.m_Size
    nodeClone.m_Name = Me.m_Name
    nodeClone.m_LangNameIndex = Me.m_LangNameIndex
    nodeClone.m_LangNameScope = Me.m_LangNameScope
    nodeClone.m_LangUnitIndex = Me.m_LangUnitIndex
    nodeClone.m_LangUnitScope = Me.m_LangUnitScope
    nodeClone.m_LangCommentIndex = Me.m_LangCommentIndex
    nodeClone.m_LangCommentScope = Me.m_LangCommentScope
    nodeClone.m_TypeIndex = Me.m_TypeIndex

    Return nodeClone
  End Function

#Region "ICloneable Members"

  ''' <summary>
  ''' Forwards to the typed Clone, so ICloneable callers get the same copy.
  ''' </summary>
  Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
    Return Clone()
  End Function

#End Region

#End Region

End Class
End Namespace
