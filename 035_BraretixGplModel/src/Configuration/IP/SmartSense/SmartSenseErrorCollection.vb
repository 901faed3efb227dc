' Collects smart sense diagnostics of three severities in a plain list, with helpers that build
' each entry and views filtered by severity.
Imports Braretix.Gpl.Model.Compilation

Namespace Configuration.IP.SmartSense
    Public Class SmartSenseErrorCollection
        Inherits List(Of SmartSenseError)

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Each view is a lazy Where over the live list, so it includes entries added later and is
        ''' filtered again each time it is enumerated.
        ''' </summary>
        Public ReadOnly Property Criticals As IEnumerable(Of SmartSenseError)
            Get
                Return Me.Where(Function(e) e.Severity = ErrorSeverity.Critical)
            End Get
        End Property

        Public ReadOnly Property Warnings As IEnumerable(Of SmartSenseError)
            Get
                Return Me.Where(Function(e) e.Severity = ErrorSeverity.Warning)
            End Get
        End Property

        Public ReadOnly Property Messages As IEnumerable(Of SmartSenseError)
            Get
                Return Me.Where(Function(e) e.Severity = ErrorSeverity.Message)
            End Get
        End Property

        ''' <summary>
        ''' The one-argument overloads pass Nothing as the entity, which gives an error that is tied
        ''' to no entity.
        ''' </summary>
        Public Sub AddCritical(message As String)
            Me.AddCritical(message, Nothing)
        End Sub

        Public Sub AddCritical(message As String, entityInError As ISmartSenseEntity
                               )
            Dim err = New SmartSenseError(message, ErrorSeverity.Critical, entityInError)
            ' Entries keep insertion order, because every helper only appends.
            Me.Add(err)
        End Sub

        Public Sub AddWarning(message As String)
            Me.AddWarning(message, Nothing)
        End Sub

        Public Sub AddWarning(message As String, entityInError As ISmartSenseEntity)
            Dim err = New SmartSenseError(message, ErrorSeverity.Warning, entityInError)
            Me.Add(err)
        End Sub

        Public Sub AddMessage(message As String)
            Me.AddMessage(message, Nothing)
        End Sub

        Public Sub AddMessage(message As String, entityInError As ISmartSenseEntity)
            Dim err = New SmartSenseError(message, ErrorSeverity.Message, entityInError)
            Me.Add(err)
        End Sub

    End Class
End Namespace
