Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Collections.Generic
Imports System.IO
Imports Braretix.Gpl.Model.Configuration
Imports System.Drawing
Namespace Compilation
    ''' <summary>
    ''' Represents the output of a compilation process
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class CompilationOutput
#Region "Properties"

        Private m_ProjectCompiler As IProjectCompiler
        ''' <summary>
        ''' Gets the project compiler of the compilation output.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ProjectCompiler As IProjectCompiler
            Get
                Return m_ProjectCompiler
            End Get
        End Property

        Private m_CompilationStartDate As Date
        ''' <summary>
        ''' Gets the compilation start date.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CompilationStartDate() As Date
            Get
                Return m_CompilationStartDate
            End Get
        End Property

        Private m_CompilationEndDate As Date
        ''' <summary>
        ''' Gets the compilation end date.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CompilationEndDate() As Date
            Get
                Return m_CompilationEndDate
            End Get
        End Property

        ''' <summary>
        ''' Gets whether or not the compilation completed without any critical error. 
        ''' This property may be 'True' even though some warnings were returned.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public MustOverride ReadOnly Property CompilationSucceeded As Boolean

        ''' <summary>
        ''' Gets the compilation time (the difference between the the start and the 
        ''' end date).
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CompilationTime() As TimeSpan
            Get
                ' Until BeginCompilation and FinishCompilation have both run, one side is still
                ' the default Date (year 1). An unset end gives a negative span. An unset start
                ' gives a span of about two thousand years.
                Return m_CompilationEndDate.Subtract(m_CompilationStartDate)
            End Get
        End Property

        ''' <summary>
        ''' Starts empty, so CanSendOutputToDevice is True for a new output. SetErrorList replaces
        ''' this instance.
        ''' </summary>
        Private m_Errors As List(Of CompilationError) = New List(Of CompilationError)()

        ''' <summary>
        ''' Gets the errors reported at the compilation time.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Errors() As List(Of CompilationError)
            Get
                ' Returns the live list, not a copy. Entries that callers add directly count
                ' toward CanSendOutputToDevice.
                Return m_Errors
            End Get
        End Property

        ''' <summary>
        ''' Gets the  the compiled code's RAM usage.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public MustOverride ReadOnly Property RamUsage As Integer

        ''' <summary>
        ''' Gets the compiled code's flash (code) usage.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        Public MustOverride ReadOnly Property CodeSize As Integer

        ''' <summary>
        ''' Only Error severity blocks sending. An output with nothing but warnings, or an empty
        ''' list, returns True. This check is separate from CompilationSucceeded, which subclasses
        ''' define.
        ''' </summary>
        Public ReadOnly Property CanSendOutputToDevice As Boolean
            Get
                For Each altError As CompilationError In m_Errors
                    If altError.Severity = ErrorSeverity.[Error] Then Return False
                Next

                Return True
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Initializes a new instance of the CompilationOutput class.
        ''' </summary>
        ''' <param name="projectCompiler"></param>
        ''' <remarks></remarks>
        Protected Sub New(ByVal projectCompiler As IProjectCompiler)
            m_ProjectCompiler = projectCompiler
        End Sub


#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Adds an error to the list.
        ''' </summary>
        ''' <param name="block"></param>
        ''' <param name="link"></param>
        ''' <param name="message"></param>
        ''' <remarks></remarks>
        Public MustOverride Sub AddError(ByVal block As Block, ByVal link As Link, ByVal port As IPort, ByVal document As IDrawingDocument, ByVal message As String, ByVal severity As ErrorSeverity)

        ''' <summary>
        ''' Adds an error of Critical severity to the list.
        ''' </summary>
        Public Sub AddError(ByVal block As Block, ByVal link As Link, ByVal port As IPort, ByVal document As IDrawingDocument, ByVal message As String)
            AddError(block, link, port, document, message, ErrorSeverity.Critical)
        End Sub

        ''' <summary>
        ''' Sets the compiled code's RAM usage.
        ''' </summary>
        ''' <value></value>
        Public MustOverride Sub SetRamUsage(size As Integer)

        ''' <summary>
        ''' Dumps the result of this compilation output into the folder path.
        ''' </summary>
        ''' <param name="folder">Folder where to dump the result.</param>
        ''' <remarks></remarks>
        Public Overridable Sub DumpToFolder(ByVal folder As String)

        End Sub

        ''' <summary>
        ''' Marks the start of the compilation.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub BeginCompilation()
            ' Uses local time. A clock or daylight-saving change between begin and finish is
            ' carried into CompilationTime.
            m_CompilationStartDate = DateTime.Now
        End Sub

        ''' <summary>
        ''' Marks the end of the compilation.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub FinishCompilation()
            m_CompilationEndDate = DateTime.Now
        End Sub

        ''' <summary>
        ''' Sets the list content one item at a time.  Used for persistence 
        ''' purpose.
        ''' </summary>
        ''' <param name="errors">A list of <see cref="CompilationError">compilation 
        ''' errors</see></param>
        ''' <remarks></remarks>
        Public Sub SetErrorList(ByVal errors As List(Of CompilationError))
            ' Stores the given list itself, not a copy. The caller must not pass Nothing, because
            ' CanSendOutputToDevice iterates the list without a check.
            m_Errors = errors
        End Sub

#End Region

#Region "Protected Functions"

        ''' <summary>
        ''' Sets the compilation start date.
        ''' </summary>
        ''' <param name="startDate"></param>
        ''' <remarks></remarks>
        Protected Sub SetCompilationStartDate(ByVal startDate As Date)
            ' Lets subclasses restore persisted dates without calling BeginCompilation.
            m_CompilationStartDate = startDate
        End Sub

        ''' <summary>
        ''' Sets the compilation end date.
        ''' </summary>
        ''' <param name="endDate"></param>
        ''' <remarks></remarks>
        Protected Sub SetCompilationEndDate(ByVal endDate As Date)
            m_CompilationEndDate = endDate
        End Sub

#End Region

    End Class

End Namespace
