Option Explicit On
Option Strict On

Namespace Lon.Drf
    ''' <summary>
    ''' A format file that is read once, on demand. Format definitions are grouped by lower-case
    ''' type name. One converter per type name is created and kept until disposal.
    ''' </summary>
    Public MustInherit Class FormatFile
        Inherits DrfFile
        Implements IDisposable


#Region "Abstract definitions"

        Protected MustOverride Sub LoadTextFile()

#End Region

#Region "Fields"

        Private m_Text As String 'Holds the entire content of the file

        Private m_Converters As New Dictionary(Of String, FormatConverter)
        Private m_TypeFile As TypeFile
        Private m_NetworkVariableTypes As FormatCollection
        Private m_ConfigurationPropertyTypes As FormatCollection
        Private m_Formats As New Generic.Dictionary(Of String, Generic.List(Of String)) 'Holds the Format data
        Private m_FileRead As Boolean = False
        Private m_IsDisposed As Boolean


#End Region

#Region "Properties"


        Public ReadOnly Property NetworkVariableTypes() As FormatCollection
            Get
                If m_NetworkVariableTypes Is Nothing Then
                    m_NetworkVariableTypes = GetNetworkVariableTypes()
                End If
                Return m_NetworkVariableTypes
            End Get
        End Property

        Public ReadOnly Property ConfigurationPropertyTypes() As FormatCollection
            Get
                If m_ConfigurationPropertyTypes Is Nothing Then
                    m_ConfigurationPropertyTypes = GetConfigurationPropertyTypes()
                End If
                Return m_ConfigurationPropertyTypes
            End Get
        End Property

        Public ReadOnly Property TypeFile() As TypeFile
            Get
                If m_TypeFile Is Nothing Then
                    ' Reading Text loads and parses this file before the type file is looked up.
                    Dim preload As String = Me.Text
                    m_TypeFile = Me.Catalog.GetFileFromProgramId(Of TypeFile)(Me.Scope, Me.ProgramId, True)
                End If
                Return m_TypeFile
            End Get
        End Property

        Protected Property Text() As String
            Get
                ' LoadTextFile must assign Text. Otherwise LoadAllFormats reads Text again and
                ' re-enters ReadFile before m_FileRead is set. Once m_FileRead is True, a Nothing
                ' Text is returned as it is.
                If m_Text Is Nothing Then
                    ReadFile()
                End If
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Friend Sub New(ByVal filePath As String, ByVal fileScope As FileScope, ByVal programId As ProgramIdInfo, ByVal owner As DrfCatalog)
            MyBase.New(filePath, fileScope, programId, owner)
        End Sub

#End Region

#Region "Dispose"

        ''' <summary>
        ''' m_IsDisposed is set even when called without disposing, so a later Dispose(True) does
        ''' not clear the converters.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_IsDisposed Then
                If disposing Then
                    m_Converters.Clear()
                End If
            End If
            Me.m_IsDisposed = True
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "ReadFile"

        Private Sub ReadFile()
            If m_FileRead = True Then
                Return
            End If
            LoadTextFile()
            LoadAllFormats()
            ' The flag is set only after both steps finish, so an exception leaves the file to be
            ' read again on the next call. ReadFile itself takes no lock, so two threads can both
            ' run it.
            m_FileRead = True
        End Sub

#End Region

#Region "GetFormats"

        Private Sub LoadAllFormats()

            ' Each match is one definition: an optional "+" or "*", a type name, then "#suffix:"
            ' or ":", and a body that ends in ";" at the end of a line. A ";" inside double quotes
            ' does not end the body, and the body may run over several lines. For the line
            ' mytype#US: "a;b" *2;  TypeName is mytype and Format is everything before the last
            ' ";".
            Dim formatMatches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(Text, "^\s*(?<Format>(\+|\*)?\s*(?<TypeName>\w+)((\#[^\:]*\:)|(\s*\:))([^"";]|""[^""]*"")*);\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled Or System.Text.RegularExpressions.RegexOptions.Multiline)
            Dim typeName As String
            Dim formatMatch As System.Text.RegularExpressions.Match
            SyncLock m_Formats
                ' Checking the count under the lock keeps a second concurrent load from adding
                ' every definition twice.
                If m_Formats.Count > 0 Then Exit Sub
                For Each formatMatch In formatMatches
                    ' Keys are lower-cased, and every lookup lower-cases the name too, so type
                    ' names match regardless of case. Several definitions of one type are kept in
                    ' file order.
                    typeName = formatMatch.Groups("TypeName").Value.ToLower()
                    If Not m_Formats.ContainsKey(typeName) Then
                        m_Formats.Add(typeName, New List(Of String))
                    End If
                    m_Formats.Item(typeName).Add(formatMatch.Groups("Format").Value)
                Next
            End SyncLock

        End Sub

#End Region

#Region "GetFormatConverions Methods"

        Public Function GetFormatConverter(ByVal typeName As String) As FormatConverter
            ReadFile()
            SyncLock m_Converters
                ' One converter is cached per lower-case name. It keeps the casing of the first
                ' caller's typeName, which TypeRootNode then uses for its case-sensitive prefix
                ' check.
                If m_Converters.ContainsKey(typeName.ToLower()) Then
                    Return m_Converters.Item(typeName.ToLower())
                End If
                Dim formats As List(Of String) = GetFormatsFromType(typeName)
                Dim converter As New FormatConverter(Me, typeName, formats)
                m_Converters.Add(typeName.ToLower(), converter)
                Return converter
            End SyncLock

        End Function

        Friend Function GetFormatsFromType(ByVal typeName As String) As List(Of String)
            Dim key As String = typeName.ToLower()
            SyncLock m_Formats
                If m_Formats.ContainsKey(key) Then
                    ' The stored list itself is returned, so a caller that changes it alters the
                    ' cached definitions.
                    Return m_Formats.Item(key)
                End If
                ' An unknown type gets a new empty list that is not stored. The caller still
                ' builds and caches a converter with no formats.
                Return New List(Of String)
            End SyncLock
        End Function

#End Region

#Region "GetTypes Methods"

        Private Function GetNetworkVariableTypes() As FormatCollection
            ' Only named roots of the type file's network variable tree are listed, each under
            ' this file's scope and program ID.
            ReadFile()
            Dim types As New FormatCollection(Me)
            For Each root As TreeNodeBase In Me.TypeFile(TypeTreeSource.NetworkVariable).Values
                If String.IsNullOrEmpty(root.Name) = False Then
                    types.Add(New TypeFormatInfo(root.Name, Me.Scope, Me.ProgramId))
                End If
            Next
            Return types
        End Function

        Private Function GetConfigurationPropertyTypes() As FormatCollection
            ' Only named roots of the configuration property tree are listed, each under this
            ' file's scope and program ID.
            ReadFile()
            Dim types As New FormatCollection(Me)
            For Each root As TreeNodeBase In Me.TypeFile(TypeTreeSource.ConfigurationProperty).Values
                If String.IsNullOrEmpty(root.Name) = False Then
                    types.Add(New TypeFormatInfo(root.Name, Me.Scope, Me.ProgramId))
                End If
            Next
            Return types
        End Function

#End Region

    End Class
End Namespace
