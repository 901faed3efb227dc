' Supplies an Infragistics embeddable editor owner that only serves a value list. Editor, value
' and editor element all come back as Nothing, and design mode is always False. The ValueList
' property creates the list on first read and GetValueList hands it out, while Clear empties its
' items without creating it.
Imports NLog
Imports Braretix.Scheduler.Utils

Public Class EmbeddableEditorOwnerWithValueList
    Inherits Infragistics.Win.EmbeddableEditorOwnerBase

    Private m_ValueList As Infragistics.Win.ValueList = Nothing

    Public Sub New()
        MyBase.New()
        Logger = LogManager.GetLogger(LoggerNameProvider.Model)
    End Sub

    Public Overrides ReadOnly Property DesignMode() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function GetEditor(ByVal ownerContext As Object) As Infragistics.Win.EmbeddableEditorBase
        Return Nothing
    End Function

    Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
        Return Nothing
    End Function

    Protected Property Logger As Logger

    Public ReadOnly Property ValueList As Infragistics.Win.ValueList
        Get
            ' Built on first read, so GetValueList never returns Nothing and every caller gets the
            ' same instance until the owner is discarded.
            If m_ValueList Is Nothing Then
                m_ValueList = New Infragistics.Win.ValueList
            End If

            Return m_ValueList
        End Get
    End Property

    Public Overrides Function GetValueList(ByVal ownerContext As Object) As Infragistics.Win.IValueList
        Return ValueList
    End Function

    Public Sub Clear()
        Try
            If m_ValueList IsNot Nothing Then m_ValueList.ValueListItems.Clear()

        Catch ex As Exception
            ' A failure while clearing is logged with an empty message and not rethrown, so Clear
            ' never throws to its caller.
            Logger.Error("", ex)
        End Try
    End Sub

    Public Overrides Function GetEditorElement(ByVal ownerContext As Object) As Infragistics.Win.EmbeddableUIElementBase
        Return Nothing
    End Function

End Class
