' Carries the event data for a debug session that is about to start: the project, fixed at
' construction, and its compilation output. Cancel starts as False and Output can be replaced, so
' a handler can request cancellation or swap in a different compilation output before the session
' proceeds.
Imports Braretix.Gpl.Model.Compilation

Namespace Debug
    Public Class DebugStartingEventArgs
        Inherits EventArgs

#Region " Fields "

        Private m_Cancel As Boolean = False

        Private m_Projet As Project

        Private m_CompilationOutput As CompilationOutput

#End Region

#Region " Properties "

        Public Property Cancel() As Boolean
            Get
                Return Me.m_Cancel
            End Get

            Set(ByVal value As Boolean)
                Me.m_Cancel = value
            End Set

        End Property

        Public ReadOnly Property Projet() As Project
            Get
                Return Me.m_Projet
            End Get

        End Property

        Public Property Output() As CompilationOutput
            Get
                Return Me.m_CompilationOutput
            End Get

            Set(ByVal value As CompilationOutput)
                Me.m_CompilationOutput = value
            End Set

        End Property

#End Region


#Region " Constructors "

        Public Sub New(ByVal projet As Project, ByVal output As CompilationOutput)
            Me.m_Projet = projet
            Me.m_CompilationOutput = output
        End Sub

#End Region

    End Class
End Namespace
