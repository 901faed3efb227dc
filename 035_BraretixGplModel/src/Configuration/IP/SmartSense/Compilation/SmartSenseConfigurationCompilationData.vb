' Holds the state of one compilation run: the compiler and project it was started with, the output
' being filled in, and the set of entities already validated. The output is created in the
' constructor and is handed this object, so each run has its own output and its own validated set.
Namespace Configuration.IP.SmartSense.Compilation
    Public Class SmartSenseConfigurationCompilationData
        Private m_Compiler As SmartSenseConfigurationCompiler
        Private m_Project As Project
        Private m_Output As SmartSenseConfigurationCompilationOutput
        Private m_ValidatedEntities As HashSet(Of ISmartSenseEntity)

        Public ReadOnly Property Compiler As SmartSenseConfigurationCompiler
            Get
                Return m_Compiler
            End Get
        End Property

        Public ReadOnly Property Project As Project
            Get
                Return m_Project
            End Get
        End Property

        Public ReadOnly Property Output As SmartSenseConfigurationCompilationOutput
            Get
                Return m_Output
            End Get
        End Property

        Public ReadOnly Property ValidatedEntities As HashSet(Of ISmartSenseEntity)
            Get
                Return m_ValidatedEntities
            End Get
        End Property

        Public Sub New(compiler As SmartSenseConfigurationCompiler, project As Project)
            m_Compiler = compiler
            m_Project = project
            m_Output = New SmartSenseConfigurationCompilationOutput(Me)
            ' Starts empty for each run, and as a HashSet it holds each entity at most once, so
            ' adding an entity that is already there leaves the set unchanged.
            m_ValidatedEntities = New HashSet(Of ISmartSenseEntity)
        End Sub
    End Class

End Namespace
