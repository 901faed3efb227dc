' Shows the standard Windows Forms open and save dialogs, filtered to one extension, and returns
' the chosen path. Cancelling either dialog returns an empty string.
Imports System.Windows.Forms
Imports System.IO

Namespace Tool
Friend NotInheritable Class File

#Region "Public Method"

    Public Shared Function OpenDataFile(ByVal defaultName As String, ByVal defaultDir As String, ByVal [extension] As String) As String
        Using openFileDialog = New OpenFileDialog()
            With openFileDialog
                .CheckFileExists = True
                .DefaultExt = [extension]
                ' The extension is given without a dot; "xml" builds the filter "xml Files
                ' (*.xml)|*.xml".
                .Filter = String.Format("{0} Files (*.{0})|*.{0}", [extension])
                .FileName = String.Empty
                .InitialDirectory = defaultDir

                Dim result = openFileDialog.ShowDialog()

                If result = System.Windows.Forms.DialogResult.OK Then
                    Return openFileDialog.FileName
                Else
                    Return String.Empty
                End If
            End With
        End Using
    End Function

    Public Shared Function SaveDataFile(ByVal defaultName As String, ByVal defaultDir As String, ByVal [extension] As String) As String

        Using saveFileDialog = New SaveFileDialog()

            With saveFileDialog

                .CheckFileExists = False
                ' New names are allowed, and choosing an existing file asks before replacing it.
                .OverwritePrompt = True
                .DefaultExt = [extension]
                .Filter = String.Format("{0} Files (*.{0})|*.{0}", [extension])
                .FileName = defaultName
                .InitialDirectory = defaultDir

                Dim result = .ShowDialog

                If result = System.Windows.Forms.DialogResult.OK Then
                    Return .FileName
                Else
                    Return String.Empty
                End If

            End With

        End Using

    End Function

#End Region

End Class
End Namespace
