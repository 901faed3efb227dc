' Loads a DRF set XML document once and splits it into four section objects: type, format, profile
' and language definitions. Each section gets the same path, scope, program id and owning catalog,
' and callers fetch a section by its class through GetFileImplementation. XmlFileIndex is a
' dictionary of nodes whose composite keys carry both a number and a name, so a node can be found
' by either part alone. XmlFileIndexKey supplies the operators for those partial matches, and
' Empty signals that nothing was found.
Imports System.Xml
Imports Braretix.Shared.Xml

Namespace Lon.Drf

  Friend Class XmlDrfFile
    Implements IXmlDrfFile

    ''' <summary>
    ''' These header values come from the root element's attributes in the constructor and are
    ''' passed on to every section object.
    ''' </summary>
    Private m_Scope As FileScope
    Private m_ProgramId As ProgramIdInfo
    Private m_DrfSetName As String
    Private m_Catalog As XmlCatalog
    ''' <summary>
    ''' Once the constructor finishes, this holds exactly one entry for each of the four FileType
    ''' values it adds.
    ''' </summary>
    Private m_DrfFiles As New Dictionary(Of FileType, DrfFile)

#Region "Properties"

    Public ReadOnly Property Catalog() As XmlCatalog Implements IXmlDrfFile.Catalog
      Get
        Return m_Catalog
      End Get
    End Property

    Public ReadOnly Property Scope() As FileScope Implements IXmlDrfFile.Scope
      Get
        Return m_Scope
      End Get
    End Property

    Public ReadOnly Property ProgramId() As ProgramIdInfo Implements IXmlDrfFile.ProgramId
      Get
        Return m_ProgramId
      End Get
    End Property

    Public ReadOnly Property Name() As String Implements IXmlDrfFile.Name
      Get
        Return m_DrfSetName
      End Get
    End Property

#End Region


    Friend Sub New(filePath As String, owner As XmlCatalog)
      m_Catalog = owner
      Dim xmlDoc As XmlDocument = New XmlDocument()
      xmlDoc.Load(filePath)
      ' CInt fails on non-numeric text, and any integer is cast to FileScope as it stands.
      m_Scope = CType(CInt(XmlTools.GetAttributeValue("scope", xmlDoc.DocumentElement)), FileScope)
      m_ProgramId = New ProgramIdInfo(XmlTools.GetAttributeValue("programId", xmlDoc.DocumentElement))
      m_DrfSetName = XmlTools.GetAttributeValue("name", xmlDoc.DocumentElement)
      ' Every section reuses the already parsed document. When a section element is absent,
      ' SelectSingleNode returns Nothing, and that Nothing is what the section constructor
      ' receives.
      m_DrfFiles.Add(FileType.Type, New XmlTypeFile(filePath, m_Scope, m_ProgramId, owner, xmlDoc.SelectSingleNode("/DrfSet/TypeDefinitions")))
      m_DrfFiles.Add(FileType.Format, New XmlFormatFile(filePath, m_Scope, m_ProgramId, owner, xmlDoc.SelectSingleNode("/DrfSet/FormatDefinitions")))
      m_DrfFiles.Add(FileType.FunctionalProfile, New XmlProfileFile(filePath, m_Scope, m_ProgramId, owner, xmlDoc.SelectSingleNode("/DrfSet/ProfileDefinitions")))
      ' The [1] predicate selects only the first Strings element, so any later Strings blocks
      ' never reach the language file.
      m_DrfFiles.Add(FileType.LanguageResource, New XmlLanguageFile(filePath, m_Scope, m_ProgramId, owner, xmlDoc.SelectSingleNode("/DrfSet/LanguageDefinitions/Strings[1]")))
    End Sub


    ''' <summary>
    ''' Maps T to its FileType and returns the stored section. If that FileType is not one of the
    ''' four keys, the lookup throws KeyNotFoundException.
    ''' </summary>
    Public Function GetFileImplementation(Of T As DrfFile)() As T Implements IXmlDrfFile.GetFileImplementation
      Return CType(m_DrfFiles(DrfFile.ResolveFileType(Of T)), T)
    End Function


  End Class

  Friend Class XmlFileIndex
    Inherits Dictionary(Of XmlFileIndexKey, XmlNode)

#Region "Public Methods"

    ''' <summary>
    ''' Find returns the first key in Keys order whose IndexKey matches, so when two keys share an
    ''' index, the one met first wins.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(index As Integer) As XmlNode
      Get
        Dim key As XmlFileIndexKey = Find(index)
        If key <> XmlFileIndexKey.Empty Then
          Return MyBase.Item(key)
        Else
          Throw New KeyNotFoundException
        End If
      End Get
    End Property

    Default Public Overloads ReadOnly Property Item(name As String) As XmlNode
      Get
        Dim key As XmlFileIndexKey = Find(name)
        If key <> XmlFileIndexKey.Empty Then
          Return MyBase.Item(key)
        Else
          Throw New KeyNotFoundException
        End If
      End Get
    End Property

    Public Overloads Function ContainsKey(typeIndex As Integer) As Boolean
      Return Find(typeIndex) <> XmlFileIndexKey.Empty
    End Function

    Public Overloads Function ContainsKey(typeName As String) As Boolean
      Return Find(typeName) <> XmlFileIndexKey.Empty
    End Function

#End Region

#Region "Search Functions"
    ''' <summary>
    ''' Linear scan costing O(n) per call, unlike the hashed lookup on a full composite key.
    ''' </summary>
    Public Function Find(typeIndex As Integer) As XmlFileIndexKey
      For Each index As XmlFileIndexKey In Keys
        If index = typeIndex Then
          Return index
        End If
      Next
      ' Empty is the default structure value, so a stored key that compares equal to it is
      ' reported as missing.
      Return XmlFileIndexKey.Empty
    End Function

    Public Function Find(typeName As String) As XmlFileIndexKey
      For Each index As XmlFileIndexKey In Keys
        If index = typeName Then
          Return index
        End If
      Next
      Return XmlFileIndexKey.Empty
    End Function

#End Region

  End Class

  <DebuggerDisplay("Index:{IndexKey} Name:{NameKey}")>
  Public Structure XmlFileIndexKey

    ''' <summary>
    ''' Never assigned, so it keeps the default value: IndexKey 0 and NameKey Nothing.
    ''' </summary>
    Public Shared ReadOnly Empty As XmlFileIndexKey

    Private m_IndexKey As Integer
    Private m_NameKey As String

    Public ReadOnly Property IndexKey() As Integer
      Get
        Return m_IndexKey
      End Get
    End Property

    Public ReadOnly Property NameKey() As String
      Get
        Return m_NameKey
      End Get
    End Property

#Region "Public Methods"

    Public Sub New(indexKey As Integer, nameKey As String)
      m_IndexKey = indexKey
      m_NameKey = nameKey
    End Sub

    ''' <summary>
    ''' Full equality needs both parts to match. The mixed operators below compare only one part, so
    ''' key = 5 is True for both (5, "A") and (5, "B").
    ''' </summary>
    Public Shared Operator =(key1 As XmlFileIndexKey, key2 As XmlFileIndexKey) As Boolean
      If key1.IndexKey = key2.IndexKey AndAlso key1.NameKey = key2.NameKey Then
        Return True
      Else
        Return False
      End If
    End Operator

    Public Shared Operator <>(key1 As XmlFileIndexKey, key2 As XmlFileIndexKey) As Boolean
      If key1.IndexKey = key2.IndexKey AndAlso key1.NameKey = key2.NameKey Then
        Return False
      Else
        Return True
      End If
    End Operator

    Public Shared Operator =(key As XmlFileIndexKey, typeIndex As Integer) As Boolean
      If key.IndexKey = typeIndex Then
        Return True
      Else
        Return False
      End If
    End Operator

    Public Shared Operator <>(key As XmlFileIndexKey, typeIndex As Integer) As Boolean
      If key.IndexKey = typeIndex Then
        Return False
      Else
        Return True
      End If
    End Operator

    Public Shared Operator =(key As XmlFileIndexKey, typeName As String) As Boolean
      If key.NameKey = typeName Then
        Return True
      Else
        Return False
      End If
    End Operator

    Public Shared Operator <>(key As XmlFileIndexKey, typeName As String) As Boolean
      If key.NameKey = typeName Then
        Return False
      Else
        Return True
      End If
    End Operator

#End Region


  End Structure

End Namespace
