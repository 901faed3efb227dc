' Runs a query by passing each queried item through the registered handlers in registration order,
' with all handlers writing into one ReferenceAnalysisResult. Registering ignores duplicates, and
' unregistering ignores handlers that are not registered. The project and selected items given to
' the constructor are only exposed for handlers to read; Analyze uses the query's own item list.
Imports NLog
Imports Braretix.Shared
Imports Braretix.Shared.Traces
Imports Braretix.Gpl.Model.Configuration

Public Class ReferenceAnalyzer

    Private m_AnalysisHandlers As List(Of IReferenceAnalysisHandler) = New List(Of IReferenceAnalysisHandler)

    Private m_Project As Project

    Private m_SelectedReferenceables As List(Of IReferenceable)

    Public ReadOnly Property AnalysisHandlers As List(Of IReferenceAnalysisHandler)
        Get
            Return Me.m_AnalysisHandlers
        End Get
    End Property

    Public ReadOnly Property Project As Project
        Get
            Return Me.m_Project
        End Get
    End Property

    Public ReadOnly Property SelectedReferenceables As List(Of IReferenceable)
        Get
            Return Me.m_SelectedReferenceables
        End Get
    End Property

    Public Sub New(project As Project, items As List(Of IReferenceable))
        Me.m_Project = project
        Me.m_SelectedReferenceables = items
    End Sub

    Public Sub RegisterAnalysisHandler(handler As IReferenceAnalysisHandler)
        If (Not Me.m_AnalysisHandlers.Contains(handler)) Then
            Me.m_AnalysisHandlers.Add(handler)
        End If
    End Sub

    Public Sub UnregisterAnalysisHandler(handler As IReferenceAnalysisHandler)
        If (Me.m_AnalysisHandlers.Contains(handler)) Then
            Me.m_AnalysisHandlers.Remove(handler)
        End If
    End Sub

    ''' <summary>
    ''' Under FirstRef, the first handler that reports a reference ends the loop for this item;
    ''' under other scopes every handler runs. Analyze passes itself as analyzer.
    ''' </summary>
    Private Sub AnalyzeReferenceable(analyzer As ReferenceAnalyzer, referenceable As IReferenceable, result As ReferenceAnalysisResult)
        For Each analysisHandler As IReferenceAnalysisHandler In Me.m_AnalysisHandlers
            If analysisHandler.AnalyzeReferences(analyzer, referenceable, result) AndAlso
                (result.Query.Options.Scope = ReferenceAnalysisScope.FirstRef) Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handlers must be registered before this call; with none registered, the result holds an
    ''' empty list for each item.
    ''' </summary>
    Public Function Analyze(query As ReferenceAnalysisQuery) As ReferenceAnalysisResult
        Dim resultat As ReferenceAnalysisResult = New ReferenceAnalysisResult(query)
        For Each referenceable As IReferenceable In query.Referenceables
            Me.AnalyzeReferenceable(Me, referenceable, resultat)
        Next
        Return resultat
    End Function

End Class
