' Turns one snippet file into generated class code through a SnippetLoader created in a fresh
' AppDomain. Load failures are wrapped in InvalidSnippetContentException. The expected order is:
' construct (which creates the domain and the loader proxy), call Parse, set the class and display
' properties, then call GenerateClass. GenerateClass passes those properties to the loader and
' keeps the reference list it returns. All the parsing and generating work happens in the loader
' across the domain boundary; this class only holds the inputs and forwards calls.
Imports Braretix.Gpl.ToolboxBuilder.ClassLoader.Model
Imports System.IO
Imports Braretix.Gpl.Model.Shapes.Blocks


Namespace Model
    ''' <summary>
    ''' Parse throws this with the loader's message and the original exception as inner, so callers
    ''' can catch one type for any parse failure.
    ''' </summary>
    Public Class InvalidSnippetContentException
        Inherits Exception

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub


        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub

    End Class

    ''' <summary>
    ''' Loads one snippet file through a SnippetLoader that lives in its own AppDomain. Under
    ''' Mono the domain is not unloaded on Dispose (see Dispose).
    ''' </summary>
    Public Class SnippetParser
        Implements IDisposable

        ''' <summary>
        ''' Set by the first Dispose, which checks only this flag.
        ''' </summary>
        Private IsDisposed As Boolean
        Private m_Domain As AppDomain
        Private m_File As String
        Private m_Parser As SnippetLoader
        ''' <summary>
        ''' Nothing until GenerateClass has run.
        ''' </summary>
        Private m_References As List(Of String)

        'parser results
        Private m_Visibility As SnippetVisibility
        Private m_ClassFilename As String
        Private m_ClassName As String
        Private m_ClassNamespace As String
        Private m_ProgrammaticName As String
        Private m_ImageResourceName As String
        Private m_Color As Color
        Private m_Category As BlockCategory
        Private m_ExtraInformation As String


#Region " Properties "

        Public ReadOnly Property Domain() As AppDomain
            Get
                Return m_Domain
            End Get
        End Property


        Public ReadOnly Property File() As String
            Get
                Return m_File
            End Get
        End Property


        Friend ReadOnly Property References() As List(Of String)
            Get
                Return m_References
            End Get
        End Property


        Public Property Visibility() As SnippetVisibility
            Get
                Return m_Visibility
            End Get
            Set(ByVal value As SnippetVisibility)
                m_Visibility = value
            End Set
        End Property


        Public Property ClassFilename() As String
            Get
                Return m_ClassFilename
            End Get
            Set(ByVal Value As String)
                m_ClassFilename = Value
            End Set
        End Property

        Public Property ClassName() As String
            Get
                Return m_ClassName
            End Get
            Set(ByVal Value As String)
                m_ClassName = Value
            End Set
        End Property


        Public Property ClassNamespace() As String
            Get
                Return m_ClassNamespace
            End Get
            Set(ByVal Value As String)
                m_ClassNamespace = Value
            End Set
        End Property


        Public Property ProgrammaticName() As String
            Get
                Return m_ProgrammaticName
            End Get
            Set(ByVal Value As String)
                m_ProgrammaticName = Value
            End Set
        End Property


        Public Property ImageResourceName() As String
            Get
                Return m_ImageResourceName
            End Get
            Set(ByVal Value As String)
                m_ImageResourceName = Value
            End Set
        End Property


        Public Property Color() As Color
            Get
                Return m_Color
            End Get
            Set(ByVal Value As Color)
                m_Color = Value
            End Set
        End Property


        Public Property Category() As BlockCategory
            Get
                Return m_Category
            End Get
            Set(ByVal Value As BlockCategory)
                m_Category = Value
            End Set
        End Property


        Public Property ExtraInformation() As String
            Get
                Return m_ExtraInformation
            End Get
            Set(ByVal Value As String)
                m_ExtraInformation = Value
            End Set
        End Property

#End Region


        Public Sub New(ByVal file As String)
            ' A new GUID as the name keeps each parser's domain distinct.
            m_Domain = AppDomain.CreateDomain(System.Guid.NewGuid.ToString)
            m_File = file

            ' Create an instance of MarshalbyRefType in the second AppDomain. 
            ' A proxy to the object is returned.
            Dim loaderType As Type = GetType(SnippetLoader)
            ' Loads the loader's own assembly file into the new domain and creates the type by
            ' namespace and name. The result is a proxy, so every call on m_Parser runs inside
            ' that domain.
            m_Parser = DirectCast(m_Domain.CreateInstanceFromAndUnwrap(loaderType.Assembly.Location, loaderType.Namespace & "." & loaderType.Name), SnippetLoader)
        End Sub


        Public Sub Parse()
            Try
                ' Any exception from the loader, including failures crossing the domain boundary,
                ' is rethrown as InvalidSnippetContentException.
                m_Parser.ParseSnippetFile(m_File)
            Catch ex As Exception
                Throw New InvalidSnippetContentException(ex.Message, ex)
            End Try
        End Sub


        Public Sub GenerateClass()
            ' Visibility is sent as a Boolean that is True only for SnippetVisibility.Public. The
            ' returned list replaces any earlier References.
            m_References = m_Parser.GenerateClass(File, ClassFilename, ClassName, ClassNamespace, ProgrammaticName, True, ImageResourceName, Color, Category, Visibility = SnippetVisibility.Public, ExtraInformation)
        End Sub

#Region " IDisposable Support "

        Public Sub Dispose() Implements IDisposable.Dispose
            ' A second Dispose returns here. Domain and the parser proxy must not be used after
            ' it. Mono crashes loading a snippet in a new domain once another was unloaded, so
            ' the domain is left to end with the program.
            If IsDisposed Then Exit Sub
            IsDisposed = True
        End Sub

#End Region


    End Class
End Namespace
