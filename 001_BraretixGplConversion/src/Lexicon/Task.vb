' Wraps one named conversion action with the project it works on, and collects the info records
' that the action reports. Execute calls the Invoke delegate for a file and copies any records
' both onto that file's Infos and into Results. ExecutionResult then folds every record collected
' so far into one status value.
Namespace Lexicon
Public Class Task

    ''' <summary>
    ''' Results keeps growing across calls, so running the same task over several files gathers
    ''' every file's records in one list. A Nothing or empty result adds nothing.
    ''' </summary>
    Public Sub Execute(file As FileInfo)
        Dim result = Invoke(file, Me.Project)

        If result IsNot Nothing AndAlso result.Count > 0 Then
            file.Infos.AddRange(result.ToArray)
            Results.AddRange(result.ToArray)
        End If
    End Sub

    ''' <summary>
    ''' Starting from None, each record's Status and InfoType bits are Or-ed in. With no records the
    ''' result is None, and repeated flags leave the value unchanged.
    ''' </summary>
    Public Function ExecutionResult() As LexiconConversionStatus
        Dim returnValue = LexiconConversionStatus.None
        For Each result In Me.Results
            returnValue = returnValue Or result.Status Or result.InfoType
        Next

        Return returnValue


    End Function

    Public Sub New(ByVal project As ProjectInfo, ByVal name As String, ByVal description As String, action As Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo)))
        _Name = name
        Invoke = action
        _Project = project
        _Description = description

    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get

    End Property

    Public ReadOnly Property Description As String
        Get
            Return _Description
        End Get
    End Property

    Private ReadOnly Property Project As ProjectInfo
        Get
            Return _Project

        End Get
    End Property

    Private _Name As String
    Private _Description As String

    Private _Project As ProjectInfo

    Public ReadOnly Property Logs As List(Of String)
        Get
            Return _Logs
        End Get
    End Property
    Public ReadOnly Property Results As List(Of LexiconConversionTaskInfo)
        Get
            Return _Results
        End Get
    End Property

    ''' <summary>
    ''' Invoke is a public field, so it can be replaced after construction; Execute calls whatever
    ''' delegate it holds at the time of the call.
    ''' </summary>
    Public Invoke As Func(Of FileInfo, ProjectInfo, List(Of LexiconConversionTaskInfo))

    Private _Logs As New List(Of String)
    Private _Results As New List(Of LexiconConversionTaskInfo)

End Class
End Namespace
