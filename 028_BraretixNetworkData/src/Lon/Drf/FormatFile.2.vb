' Loads LDRF format text, caches DRF type trees, and represents tree nodes and node descriptions.
' LdrfFormatFile turns a raw LDRF file into text with one semicolon-terminated statement per line.
' TypeFile caches type trees per TypeTreeSource, resolves its FormatFile from its catalog on
' demand, and turns subclass enumeration data into member maps with readable names. UnionTreeNode
' and UnknownTreeNode supply cloning and raw-byte value handling, and UserNodeInfo lets callers
' fill in a node description after construction, including a units override.
Imports System.Text.RegularExpressions

Namespace Lon.Drf

#Region "Temp. Classes"

''' <summary>
''' LDRF-backed format file; its handle is always 0 and its catalog is the owning LdrfCatalog.
''' </summary>
Friend Class LdrfFormatFile
    Inherits FormatFile
    Implements ILdrfFile

    Private m_IsDisposed As Boolean

    ''' <summary>
    ''' Narrows the base Catalog to LdrfCatalog; the constructor only accepts an LdrfCatalog owner,
    ''' so the cast matches.
    ''' </summary>
    Public Shadows ReadOnly Property Catalog As LdrfCatalog Implements ILdrfFile.Catalog
        Get
            Return CType(MyBase.Catalog, LdrfCatalog)
        End Get
    End Property

    Public ReadOnly Property Handle As Integer Implements ILdrfFile.Handle
        Get
            Return 0
        End Get
    End Property

#Region "Constructor"

    Friend Sub New(filePath As String, fileScope As FileScope, programId As ProgramIdInfo, owner As LdrfCatalog)
        MyBase.New(filePath, fileScope, programId, owner)
    End Sub

#End Region

#Region "LdrfFile Load/Dispose"

    ''' <summary>
    ''' The regex steps depend on their order. Tabs become spaces, and whole lines starting with "!"
    ''' are dropped. A trailing "! comment" after ");" is cut back to ");". Lines ending in ";" are
    ''' marked. Every remaining CR and LF is removed to join continuation lines, and the markers
    ''' become real line breaks again.
    ''' </summary>
    Protected Overrides Sub LoadTextFile()
        Dim fileContent As String = String.Empty

        '* Get File discription
        fileContent = My.Computer.FileSystem.ReadAllText(FilePath)

        '* replace TAB by space
        fileContent = Regex.Replace(fileContent, "\t", " ")


        '* delete line begin with "!"
        '********************************************************************************************
        '! Definition Of ASCII Characters
        '********************************************************************************************
        fileContent = Regex.Replace(fileContent, "^\s*!.*\n", "", RegexOptions.Compiled Or RegexOptions.Multiline)

        '* delete commentaire after )
        '   801 (NULL_SNVT, SNVTInvalid) ; Declare The SNVT NULL_SNVT as Type 801
        fileContent = Regex.Replace(fileContent, "\)\s*;\s*!.*$", ");", RegexOptions.Compiled Or RegexOptions.Multiline)

        '* escape cariage return if end ; without commentaries
        '* is end only is ; with commentaries is ok
        '   801 (NULL_SNVT, SNVTInvalid) ;Declare The SNVT NULL_SNVT as Type 801
        fileContent = Regex.Replace(fileContent, ";\s*$\n", ";¤¤¤", RegexOptions.Multiline)

        '* delete all other cariage return
        fileContent = Regex.Replace(fileContent, "\n|\r", "")

        '* replace ";¤¤¤" by ";Cariage_return"
        fileContent = Regex.Replace(fileContent, ";¤¤¤", ";" & Environment.NewLine, RegexOptions.Multiline)

        ' For example, "A (x,\r\n y);\r\n" is marked as "A (x,\r\n y);¤¤¤", joined to "A (x,
        ' y);¤¤¤", and stored as "A (x, y);" followed by a new line.
        Text = fileContent
    End Sub

#End Region

End Class

#End Region

''' <summary>
''' Base for DRF type files. Per source, it keeps a cache of type trees, filled either one index at
''' a time or wholesale through the default indexer, and it builds enumeration member maps.
''' </summary>
Public MustInherit Class TypeFile
    Inherits DrfFile
    Implements IDisposable

#Region "Members"

    ''' <summary>
    ''' One dictionary per TypeTreeSource, indexed by the enum value; the arrays have two slots, so
    ''' a source value outside 0 and 1 would fail.
    ''' </summary>
    Private m_Types As TypeDictionary() = {New TypeDictionary(Me), New TypeDictionary(Me)}
    ''' <summary>
    ''' True once the full GetTypes result for that source has replaced the per-index cache.
    ''' </summary>
    Private m_TypesLoaded As Boolean() = {False, False}
    Private m_FormatFile As FormatFile
    Private m_IsDisposed As Boolean

#End Region

#Region "Constructor"

    Friend Sub New(filePath As String, fileScope As FileScope, programId As ProgramIdInfo, owner As DrfCatalog)
        MyBase.New(filePath, fileScope, programId, owner)
    End Sub

#End Region

#Region "Dispose"

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not m_IsDisposed Then
            If disposing Then
                m_Types(TypeTreeSource.ConfigurationProperty).Clear()
                m_Types(TypeTreeSource.NetworkVariable).Clear()
            End If
        End If
        m_IsDisposed = True
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Format File"

    ''' <summary>
    ''' Cached after the first non-null lookup; while it is Nothing, each access asks the owning
    ''' catalog again with this file's scope and program id.
    ''' </summary>
    Public ReadOnly Property FormatFile As FormatFile
        Get
            If m_FormatFile Is Nothing Then
                m_FormatFile = Catalog.GetFileFromProgramId(Of FormatFile)(Scope, ProgramId, True)
            End If
            Return m_FormatFile
        End Get
    End Property

#End Region

#Region "Types"

    ''' <summary>
    ''' On first access per source, the individually cached trees are discarded and replaced by the
    ''' full GetTypes result; later accesses return that dictionary unchanged.
    ''' </summary>
    Public ReadOnly Default Property Types(source As TypeTreeSource) As TypeDictionary
        Get
            If Not TypesLoaded(source) Then
                m_Types(source).Clear()
                m_Types(source) = GetTypes(source)
                m_TypesLoaded(source) = True
            End If
            Return m_Types(source)
        End Get
    End Property

    Public MustOverride Function GetTypeTreeRootNode(source As TypeTreeSource, typeName As String) As TreeNodeBase

    ''' <summary>
    ''' Index 0 means no type and yields Nothing. The cache keeps a clone and every cache hit
    ''' returns a fresh clone, so callers can change their tree without touching the cached one. The
    ''' lock on the m_Types array serializes both sources.
    ''' </summary>
    Public Function GetTypeTreeRootNode(source As TypeTreeSource, typeIndex As Integer) As TreeNodeBase
        If typeIndex = 0 Then Return Nothing

        SyncLock m_Types
            If m_Types(source).ContainsKey(typeIndex) Then
                Return m_Types(source)(typeIndex).Clone()
            End If

            Dim tree = ReadTypeTreeRootNode(source, typeIndex)
            m_Types(source).Add(typeIndex, tree.Clone())
            Return tree
        End SyncLock
    End Function

    Protected MustOverride Function ReadTypeTreeRootNode(source As TypeTreeSource, typeIndex As Integer) As TreeNodeBase

    Protected ReadOnly Property TypesLoaded(source As TypeTreeSource) As Boolean
        Get
            Return m_TypesLoaded(source)
        End Get
    End Property

    Protected MustOverride Function GetTypes(source As TypeTreeSource) As TypeDictionary

    Public MustOverride Function IsConfigurationPropertyInherited(typeIndex As Integer) As Boolean
#End Region

#Region "Enumeration"

    Protected MustOverride Function InternalGetEnumerationMembers(enumIndex As Integer, minimum As Integer, maximum As Integer, ByRef enumName As String) As Dictionary(Of Integer, EnumMemberInfo)

    ''' <summary>
    ''' The subclass supplies the members, and friendly names are then set in place on the returned
    ''' EnumMemberInfo objects.
    ''' </summary>
    Public Function GetEnumerationMembersByIndex(enumIndex As Integer, minimum As Integer, maximum As Integer, ByRef enumName As String) As Dictionary(Of Integer, EnumMemberInfo)
        Dim enumerations = InternalGetEnumerationMembers(enumIndex, minimum, maximum, enumName)
        SetFriendlyNameToEnumMembers(enumerations)
        Return enumerations
    End Function

    ''' <summary>
    ''' Defaults the value range to SByte limits, -128 to 127.
    ''' </summary>
    Public Function GetEnumerationMembersByIndex(enumIndex As Integer, ByRef enumName As String) As Dictionary(Of Integer, EnumMemberInfo)
        Return GetEnumerationMembersByIndex(enumIndex, SByte.MinValue, SByte.MaxValue, enumName)
    End Function

    ''' <summary>
    ''' The index is resolved from the name and returned through enumIndex; the name written back
    ''' into the literal "" is discarded.
    ''' </summary>
    Public Function GetEnumerationMembersByName(enumName As String, minimum As Integer, maximum As Integer, ByRef enumIndex As Integer) As Dictionary(Of Integer, EnumMemberInfo)
        enumIndex = GetEnumerationIndex(enumName)
        Return GetEnumerationMembersByIndex(enumIndex, minimum, maximum, "")
    End Function

    Public Function GetEnumerationInfo(enumIndex As Integer) As EnumerationInfo
        Dim enumName As String = String.Empty
        enumName = GetEnumerationName(enumIndex)
        Dim enumerationInfo As New EnumerationInfo(Me, enumIndex, enumName)
        Return enumerationInfo
    End Function

    Public Function GetEnumerationInfo(enumName As String) As EnumerationInfo
        Dim enumIndex As Integer = 0
        enumIndex = GetEnumerationIndex(enumName)
        Dim enumerationInfo As New EnumerationInfo(Me, enumIndex, enumName)
        Return enumerationInfo
    End Function

    Public MustOverride Function GetEnumerationIndex(enumName As String) As Integer

    Public MustOverride Function GetEnumerationName(enumIndex As Integer) As String

    Public MustOverride Function GetAllEnumerations() As Dictionary(Of Integer, EnumerationInfo)

    ''' <summary>
    ''' Strips a common prefix only when there are at least two members and every member starts with
    ''' the first member's text before its first underscore, ignoring case. For example, COLOR_RED
    ''' and COLOR_DARK_BLUE become "Red" and "Dark Blue", while a lone COLOR_RED becomes "Color
    ''' Red".
    ''' </summary>
    Public Sub SetFriendlyNameToEnumMembers(enumMembers As Dictionary(Of Integer, EnumMemberInfo))
        Dim prefixSize As Integer = 0
        Dim members As New List(Of EnumMemberInfo)(enumMembers.Values)

        If members.Count > 1 Then
            Dim i As Integer = members(0).MemberName.IndexOf("_")
            If i >= 0 Then
                Dim prefix As String = members(0).MemberName.Substring(0, i).ToLower

                prefixSize = prefix.Length

                For Each member In members
                    If Not member.MemberName.ToLower.StartsWith(prefix) Then
                        prefixSize = 0
                        Exit For
                    End If
                Next
            End If
        End If

        For Each member In members
            Dim friendlyName As String = member.MemberName

            friendlyName = friendlyName.ToLower.Trim
            ' Removing the prefix leaves its underscore in place; that underscore turns into a
            ' space that the following Trim drops.
            friendlyName = friendlyName.Remove(0, prefixSize)
            friendlyName = friendlyName.Replace("_", " ").Trim

            friendlyName = Globalization.CultureInfo.InvariantCulture.TextInfo.ToTitleCase(friendlyName)

            member.SetFriendlyMemberName(friendlyName)
        Next
    End Sub

#End Region

End Class

''' <summary>
''' Clones a union node by building a new one with the same NodeInfo and field count and then
''' recursively cloning each child with the new node as owner.
''' </summary>
Public Class UnionTreeNode
    Inherits StructureTreeNode

#Region "Constructor/Clone"

    Public Sub New(parent As TreeNodeBase, nodeInfo As NodeInfo, fieldCount As Integer)
        MyBase.New(parent, nodeInfo, fieldCount)
    End Sub

    Friend Overrides Function InternalClone(owner As TreeNodeBase) As TreeNodeBase
        Dim newNode As New UnionTreeNode(owner, NodeInfo, FieldCount)

        CopyProperties(newNode)

        If Me.Nodes IsNot Nothing Then
            Dim childNode As TreeNodeBase
            For Each childNode In Me.Nodes
                newNode.InternalAddNode(childNode.InternalClone(newNode))
            Next
        End If

        Return newNode
    End Function

#End Region

End Class

''' <summary>
''' Stands in for data of no known type; its value is the raw bytes written as decimals joined by
''' the field separator.
''' </summary>
Public Class UnknownTreeNode
    Inherits TreeNodeBase

#Region "Constructor"

    Public Sub New(parent As TreeNodeBase)
        MyBase.New(parent, New NodeInfo())
        NodeInfo.Name = "Unknown"
    End Sub

#End Region

#Region "Structure"

    Public Overrides ReadOnly Property IsStructure As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Set Size"

    ''' <summary>
    ''' Keeps NodeInfo.Size and the raw buffer the same length, because SetValue sizes its byte
    ''' array from NodeInfo.Size.
    ''' </summary>
    Public Sub SetSize(size As Integer)
        NodeInfo.Size = size
        RawValueHolder.SetSize(size)

    End Sub

#End Region

#Region "Clone"

    Friend Overrides Function InternalClone(owner As TreeNodeBase) As TreeNodeBase
        Dim node As New UnknownTreeNode(owner)

        CopyProperties(node)

        Return node
    End Function

#End Region

#Region "Value properties"

    ''' <summary>
    ''' Bytes {1, 200, 3} with "|" build "1|200|3|", and the trailing separator is trimmed to
    ''' "1|200|3"; only the separator's first character is used for trimming.
    ''' </summary>
    Protected Overrides Function GetValue() As Object
        Dim result As New Text.StringBuilder

        For Each b As Byte In RawValueHolder.RawValue
            result.Append(Convert.ToString(b))
            result.Append(DrfManager.Options.FieldSeparator)
        Next

        Return result.ToString.Trim(CChar(DrfManager.Options.FieldSeparator))
    End Function

    ''' <summary>
    ''' Parses separator-delimited decimal bytes into an array of NodeInfo.Size bytes and writes it
    ''' over the raw value. Fields beyond the size are ignored, missing ones stay 0, and a field
    ''' that is not a number from 0 to 255 makes Convert.ToByte throw.
    ''' </summary>
    Protected Overrides Sub SetValue(value As Object)
        If OwnerEntity IsNot Nothing AndAlso OwnerEntity.ReadOnly Then
            Throw New InvalidOperationException("The value of the field cannot be modified since the data entity """ & OwnerEntity.Name & """ is read only.")
        End If

        Dim s = CStr(value)
        Dim fields = s.Split(CChar(DrfManager.Options.FieldSeparator))
        Dim rawValue(NodeInfo.Size - 1) As Byte

        For i = 0 To fields.Length - 1
            rawValue(i) = Convert.ToByte(fields(i))
            ' Stops once the last slot is filled: with size 2, "5|6|7" yields {5, 6} and the 7 is
            ' never read.
            If i >= rawValue.Length - 1 Then Exit For
        Next

        ' Read before the write so that the change event can report both the old and the new
        ' value.
        Dim oldValue = Me.Value

        RawValueHolder.WriteBytes(rawValue, 0, 0, rawValue.Length)

        OnValueChanged(New Braretix.Shared.Properties.PropertyValueChangedEventArgs(Me, oldValue, Me.Value))
    End Sub

#End Region

End Class

''' <summary>
''' A NodeInfo that is filled in after construction through setters; it carries its own program id
''' and can override the inherited units.
''' </summary>
Public Class UserNodeInfo
    Inherits NodeInfo

#Region "Members"

    Private m_CustomUnits As String
    Private m_ProgramId As ProgramIdInfo

#End Region

#Region "Program Id"

    Public Overrides ReadOnly Property ProgramId As ProgramIdInfo
        Get
            Return m_ProgramId
        End Get
    End Property

#End Region

#Region "Units"

    ''' <summary>
    ''' An empty or Nothing custom value falls back to the base units.
    ''' </summary>
    Public Overrides ReadOnly Property Units As String
        Get
            Dim result As String
            If String.IsNullOrEmpty(m_CustomUnits) Then
                result = MyBase.Units
            Else
                result = m_CustomUnits
            End If

            Return result
        End Get
    End Property

#End Region

#Region "Set Methods"

    Public Sub SetProgramId(programId As ProgramIdInfo)
        m_ProgramId = programId
    End Sub

    Public Sub SetType(type As NodeType)
        Me.Type = type
    End Sub

    Public Sub SetOffset(offset As Integer)
        Me.Offset = offset
    End Sub

    Public Sub SetSize(size As Integer)
        Me.Size = size
    End Sub

    Public Sub SetName(name As String)
        Me.Name = name
    End Sub

    Public Sub SetLangNameIndex(index As Integer)
        Me.LangNameIndex = index
    End Sub

    Public Sub SetLangNameScope(scope As Integer)
        Me.LangNameScope = scope
    End Sub

    Public Sub SetLangUnitIndex(index As Integer)
        Me.LangUnitIndex = index
    End Sub

    Public Sub SetLangUnitScope(scope As Integer)
        Me.LangUnitScope = scope
    End Sub

    Public Sub SetLangCommentIndex(index As Integer)
        Me.LangCommentIndex = index
    End Sub

    Public Sub SetLangCommentScope(scope As Integer)
        Me.LangCommentScope = scope
    End Sub

    ''' <summary>
    ''' Passing Nothing or an empty string restores the inherited units in the Units property.
    ''' </summary>
    Public Sub SetCustomUnits(units As String)
        m_CustomUnits = units
    End Sub

    Public Sub SetTypeIndex(index As Integer)
        Me.TypeIndex = index
    End Sub

#End Region
End Class
End Namespace
