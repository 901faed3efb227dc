' Reads and writes string values under the current user's registry hive.
Imports Microsoft.Win32
Imports NLog
Imports Braretix.Scheduler.Utils

Namespace Tool
Friend NotInheritable Class Registry

    Protected Shared Property Logger() As Logger = LogManager.GetLogger(LoggerNameProvider.Model)
    ''' <summary>
    ''' The default is returned when the key cannot be opened or reading fails, and the failure is
    ''' logged. Once the key opens, the result is whatever was read for valuename. Finally closes
    ''' the key on every path.
    ''' </summary>
    Public Shared Function GetData(path As String, valuename As String, defaultvalue As String) As String
        Dim key As RegistryKey = Nothing
        Dim result As String = defaultvalue
        Try
            key = My.Computer.Registry.CurrentUser.OpenSubKey(path, False)
            If key IsNot Nothing Then
                result = CType(key.GetValue(valuename), String)
            End If
        Catch ex As Exception
            Logger.Error("", ex)
        Finally
            If key IsNot Nothing Then key.Close()
        End Try
        Return result
    End Function

    Public Shared Sub SetData(path As String, valuename As String, value As String)
        Dim key As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(path, True)
        ' Opens the key for writing, creates it when it is absent, and then stores the value as a
        ' string.
        If key Is Nothing Then key = My.Computer.Registry.CurrentUser.CreateSubKey(path)
        key.SetValue(valuename, value)
        key.Close()
    End Sub
End Class
End Namespace
