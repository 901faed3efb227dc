Imports Braretix.Shared.Runtime
Imports LCADRF32Lib

Namespace Lon.Drf

    ''' <summary>
    ''' Type file (.typ) of an <see cref="LdrfCatalog"/>: its network variable and configuration property
    ''' types and its enumerations, read through the LonMark resource library under the file's handle.
    ''' </summary>
    Friend Class LdrfTypeFile
        Inherits TypeFile
        Implements ILdrfFile

        ''' <summary>
        ''' The handle is opened by LdrfCatalog. The catalog closes it when it reopens, so it is not
        ''' valid after that.
        ''' </summary>
        Private m_Handle As Integer
        ''' <summary>
        ''' One library object per file, made stateless toward the file because each call passes
        ''' m_Handle.
        ''' </summary>
        Private m_TypesManager As New LdrfTypesClass()

        Public Shadows ReadOnly Property Catalog As LdrfCatalog Implements ILdrfFile.Catalog
            Get
                Return CType(MyBase.Catalog, LdrfCatalog)
            End Get
        End Property

        Public ReadOnly Property Handle As Integer Implements ILdrfFile.Handle
            Get
                Return m_Handle
            End Get
        End Property

        Friend Sub New(filePath As String, fileScope As FileScope, programId As ProgramIdInfo, owner As LdrfCatalog, handle As Integer)
            MyBase.New(filePath, fileScope, programId, owner)
            m_Handle = handle
        End Sub

        Public Overrides Function GetTypeTreeRootNode(source As TypeTreeSource, typeName As String) As TreeNodeBase
            ' The name is turned into an index among configuration property types or network
            ' variable types, picked by source. The index overload then does the rest.
            Return GetTypeTreeRootNode(source, m_TypesManager.GetTypeIndex(m_Handle, source = TypeTreeSource.ConfigurationProperty, typeName))
        End Function

        ''' <summary>
        ''' An index the file does not define gives Nothing, so a scope search goes on in the next file.
        ''' </summary>
        Protected Overrides Function ReadTypeTreeRootNode(source As TypeTreeSource, typeIndex As Integer) As TreeNodeBase
            ' The index is searched only in the list for the same source, so a network variable
            ' index does not match a configuration property type.
            If Array.IndexOf(m_TypesManager.GetTypeIndexes(m_Handle, source = TypeTreeSource.ConfigurationProperty), typeIndex) < 0 Then
                Return Nothing
            End If
            ' A fresh reader is built for each tree and given this file's program id.
            Return New LdrfTypeTreeReader(Me, ProgramId).GetTypeTreeRootNode(source, typeIndex)
        End Function

        ''' <summary>
        ''' A type that fails to load is logged and skipped, so the other types still load.
        ''' </summary>
        Protected Overrides Function GetTypes(source As TypeTreeSource) As TypeDictionary
            Dim types As New TypeDictionary(Me)
            ' Every index the file lists for the source is tried in turn. If one throws, only that
            ' index is lost.
            For Each typeIndex As Integer In m_TypesManager.GetTypeIndexes(m_Handle, source = TypeTreeSource.ConfigurationProperty)
                Dim typeRoot As TreeNodeBase = Nothing
                Try
                    typeRoot = ReadTypeTreeRootNode(source, typeIndex)
                Catch ex As Exception
                    ErrorManager.LogErrorBackgroundOnly(ex, String.Format("Unable to load type information. File: {0}, source:{1}, index:{2}. The error was: ", FilePath, source.ToString(), typeIndex))
                End Try
                ' A failed read leaves typeRoot Nothing, so the dictionary keeps only the trees
                ' that loaded.
                If typeRoot IsNot Nothing Then types.Add(typeIndex, typeRoot)
            Next
            Return types
        End Function

        Public Overrides Function IsConfigurationPropertyInherited(typeIndex As Integer) As Boolean
            Throw New NotSupportedException("Inherited CPs are not read from LDRF type files.")
        End Function

        ''' <summary>
        ''' The range is clamped to signed-byte limits as in the XML type files; members outside it are left out.
        ''' </summary>
        Protected Overrides Function InternalGetEnumerationMembers(enumIndex As Integer, minimum As Integer, maximum As Integer, ByRef enumName As String) As Dictionary(Of Integer, EnumMemberInfo)
            Dim allMembers As New Dictionary(Of Integer, EnumMemberInfo)
            enumName = GetEnumerationName(enumIndex)
            ' For example, a range of -200 to 300 becomes -128 to 127, so a member with value 150
            ' is not returned. A range of 0 to 10 is kept as it is.
            minimum = Math.Max(minimum, SByte.MinValue)
            maximum = Math.Min(maximum, SByte.MaxValue)
            ' Both bounds are inclusive.
            For Each member As KeyValuePair(Of Integer, String) In m_TypesManager.GetEnumMembers(m_Handle, enumIndex)
                If minimum <= member.Key AndAlso maximum >= member.Key Then
                    allMembers.Add(member.Key, New EnumMemberInfo(enumIndex, enumName, member.Key, member.Value))
                End If
            Next
            Return allMembers
        End Function

        Public Overrides Function GetEnumerationIndex(enumName As String) As Integer
            ' With no match, FirstOrDefault gives the default pair, whose Key is 0. When names
            ' repeat, the first in the library's order wins.
            Return m_TypesManager.GetEnums(m_Handle).FirstOrDefault(Function(e) e.Value = enumName).Key
        End Function

        Public Overrides Function GetEnumerationName(enumIndex As Integer) As String
            Dim result As String = String.Empty
            ' On a miss, TryGetValue sets result to Nothing. The next line turns that into an
            ' empty string.
            m_TypesManager.GetEnums(m_Handle).TryGetValue(enumIndex, result)
            Return If(result, String.Empty)
        End Function

        Public Overrides Function GetAllEnumerations() As Dictionary(Of Integer, EnumerationInfo)
            Dim enumerations As New Dictionary(Of Integer, EnumerationInfo)
            For Each enumeration As KeyValuePair(Of Integer, String) In m_TypesManager.GetEnums(m_Handle)
                enumerations.Add(enumeration.Key, New EnumerationInfo(Me, enumeration.Key, enumeration.Value))
            Next
            Return enumerations
        End Function

    End Class

End Namespace
