' Wraps one IP2Program as a configuration context with no nested contexts. Its name is built from
' the program's instance id and name.
Imports System.Collections.ObjectModel
Imports Braretix.Gpl.Model.Platforms.IP2

Namespace Configuration.IP2.Synchronization
    Public Class IP2ProgramConfigurationContext
        Implements IIP2ConfigurationContext

        Private _Program As IP2Program
        Public ReadOnly Property Program As IP2Program
            Get
                Return _Program
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IIP2ConfigurationContext.Name
            Get
                ' For example, instance id 3 and name "Main" give "Program 3 (Main)".
                Return String.Format("Program {0} ({1})", Program.ProgramInstanceId, Program.Name)
            End Get
        End Property

        Public ReadOnly Property InnerContexts As ReadOnlyCollection(Of IIP2ConfigurationContext) Implements IIP2ConfigurationContext.InnerContexts
            Get
                ' Each read returns a new empty read-only collection.
                Return New ReadOnlyCollection(Of IIP2ConfigurationContext)(New List(Of IIP2ConfigurationContext))
            End Get
        End Property

        Public Sub New(ByVal program As IP2Program)
            MyBase.New()
            _Program = program
        End Sub

    End Class

End Namespace
