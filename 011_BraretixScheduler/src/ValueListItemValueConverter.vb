' Converts between an editor's stored value and the text shown for it by looking up both
' directions in one value list given at construction. Convert marks a request handled only when
' the list finds a match and otherwise leaves it for default handling.
Imports Infragistics.Win
Imports System
Imports Infragistics.Win.UltraWinEditors
Imports Braretix.Scheduler.Model.Bacnet
Imports Braretix.Scheduler.Model.Bacnet.Enums
Imports Infragistics.Win.UltraWinListView
Public Class ValueListItemValueConverter
    Implements IEditorDataFilter
    Private valueList As Infragistics.Win.IValueList = Nothing

    Public Sub New(ByVal valueList As Infragistics.Win.IValueList)
        ' A null list is refused here, so Convert can use it without checks.
        If valueList Is Nothing Then
            Throw New System.ArgumentNullException("valueList")
        Else
            Me.valueList = valueList
        End If
    End Sub

    Public Function Convert(ByVal args As EditorDataFilterConvertArgs) As Object Implements Infragistics.Win.IEditorDataFilter.Convert

        Dim value As Object = args.Value
        Dim result As Object = Nothing
        Dim idx As Integer = -1
        ' Other directions fall through, returning Nothing with Handled unchanged.
        Select Case args.Direction
            Case ConversionDirection.DisplayToEditor
                ' GetValue sets idx through ByRef; it is reset first so a stale index cannot mark
                ' a miss as handled.
                idx = -1
                If TypeOf value Is String Then
                    ' Non-string display values are left unhandled; a text with no matching item
                    ' leaves idx at -1.
                    result = Me.valueList.GetValue(TryCast(value, String), idx)
                    If idx >= 0 Then
                        args.Handled = True
                    End If
                End If
                Exit Select
            Case ConversionDirection.EditorToDisplay
                idx = -1
                result = Me.valueList.GetText(value, idx)
                ' For example, idx 2 means the third item's text was returned.
                If idx >= 0 Then
                    args.Handled = True
                End If
                Exit Select
        End Select
        Return result
    End Function
End Class
