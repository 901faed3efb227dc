Option Strict On
Option Explicit On
Option Infer Off

Namespace Configuration.Common

    ''' <summary>
    ''' A class to contain an error message and a severity.
    ''' </summary>
    Public Class SmartVueCompilationError

        ''' <summary>
        ''' These fields are set only in the constructor, so an error cannot change after it is
        ''' created.
        ''' </summary>
        Private m_ErrorMessage As String
        Private m_Severity As Compilation.ErrorSeverity
        ''' <summary>
        ''' This is Nothing when the error is not tied to an entity.
        ''' </summary>
        Private m_EntityInError As ISmartVueEntity


        ''' <summary>
        ''' Gets the error message.
        ''' </summary>
        Public ReadOnly Property ErrorMessage As String
            Get
                Return Me.m_ErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' Gets the error severity.
        ''' </summary>
        Public ReadOnly Property Severity As Compilation.ErrorSeverity
            Get
                Return Me.m_Severity
            End Get
        End Property

        ''' <summary>
        ''' Gets the entity in error.
        ''' </summary>
        Public ReadOnly Property EntityInError As ISmartVueEntity
            Get
                Return Me.m_EntityInError
            End Get
        End Property

        ''' <summary>
        ''' Only Critical severity counts as fatal. SmartVueCompilationOutput counts these errors to
        ''' decide CompilationFailed, so errors of any other severity never fail a compilation.
        ''' </summary>
        Public ReadOnly Property Fatal As Boolean
            Get
                Return (Severity = Compilation.ErrorSeverity.Critical)
            End Get
        End Property


        ''' <summary>
        ''' Creates a new instance of the SmartVueCompilationError with the specified error message and the specified severity.
        ''' </summary>
        ''' <param name="errorMessage">The error message.</param>
        ''' <param name="severity">The error severity.</param>
        Public Sub New(ByVal errorMessage As String, ByVal severity As Compilation.ErrorSeverity)
            ' Errors created with this overload have no entity in error.
            Me.New(errorMessage, severity, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new instance of the SmartVueCompilationError with the specified error message and the specified severity and the entity generating the error.
        ''' </summary>
        ''' <param name="errorMessage">The error message.</param>
        ''' <param name="severity">The error severity.</param>
        ''' <param name="entityInError">The entity generating the error.</param>
        Public Sub New(ByVal errorMessage As String, ByVal severity As Compilation.ErrorSeverity, ByVal entityInError As ISmartVueEntity)
            Me.m_ErrorMessage = errorMessage
            Me.m_Severity = severity
            Me.m_EntityInError = entityInError
        End Sub
    End Class
End Namespace
