' Moves copied logical tree nodes through the Windows clipboard as JSON text stored under a custom
' format. The format name is built from the placeholder type's namespace and name. FromClipboard
' returns Nothing when no data in that format is present; otherwise it returns a new placeholder
' filled from the stored JSON.
Imports System.Diagnostics.CodeAnalysis

Imports Braretix.Gpl.Model.Configuration.IP

''' <summary>
''' Helper class to manage the placing and retrieval of logical Tree Nodes into the clipboard
''' </summary>
Public Class LogicalTreeNodeClipboardHelper


    ''' <summary>
    ''' Because the name is derived from the type, moving or renaming LogicalTreeNodeCopyPlaceHolder
    ''' changes the format, and clipboard data stored under the old name is no longer recognized.
    ''' </summary>
    Private Shared _ClipboardFormat As String = GetType(LogicalTreeNodeCopyPlaceHolder).Namespace + "." + GetType(LogicalTreeNodeCopyPlaceHolder).Name + ".Json"

    Public Shared Sub ToClipboard(ByVal placeHolder As LogicalTreeNodeCopyPlaceHolder)
        Clipboard.SetData(_ClipboardFormat, placeHolder.ToJson())
    End Sub

    Public Shared Function InClipboard() As Boolean
        Return Clipboard.ContainsData(_ClipboardFormat)
    End Function

    Public Shared Function FromClipboard() As LogicalTreeNodeCopyPlaceHolder
        Dim placeHolder As LogicalTreeNodeCopyPlaceHolder = Nothing
        If Clipboard.ContainsData(_ClipboardFormat) Then
            Dim placeHolderString As String = CStr(Clipboard.GetData(_ClipboardFormat))
            placeHolder = New LogicalTreeNodeCopyPlaceHolder()
            placeHolder.FromJson(placeHolderString)
        End If
        Return placeHolder
    End Function

End Class
