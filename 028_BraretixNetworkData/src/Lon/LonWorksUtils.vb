' Locates the LonWorks installation folder and the folder of DRF type files, reading each from the
' registry and falling back to a default path when the value is missing. It can also list every
' folder under a root that directly holds .typ files.
Imports Microsoft
Imports System.IO

Namespace Lon
    Public Class LonWorksUtils

        Private Const DrfLocationRegistryKey As String = "HKEY_LOCAL_MACHINE\SOFTWARE\LonWorks\LCA\Data Server\Defaults"
        Private Const DrfLocationValueName As String = "Format Catalog Path"
        Private Const DefaultLonworksLocation As String = "LonWorks"
        Private Const DefaultDrfLocation As String = "types"
        Private Const LonWorksPathKeyPath As String = "HKEY_LOCAL_MACHINE\Software\LonWorks"
        Private Const LonWorksPathValueName As String = "LonWorks Path"

        Public Shared Function GetLonWorksPath() As String
            Dim lonworksPath As String = CStr(My.Computer.Registry.GetValue(LonWorksPathKeyPath, LonWorksPathValueName, String.Empty))
            If String.IsNullOrEmpty(lonworksPath) Then
                ' Without a registry value, the result is the root of the drive holding the system
                ' directory plus LonWorks; for example, a system directory of C:\Windows\System32
                ' gives C:\LonWorks.
                Return Path.Combine(Path.GetPathRoot(Path.GetFullPath(Environment.SystemDirectory & Path.DirectorySeparatorChar)), DefaultLonworksLocation)
            End If
            Return lonworksPath
        End Function

        Public Shared Function GetCommonDrfPath() As String
            Dim commonDrfPath As String = CStr(My.Computer.Registry.GetValue(DrfLocationRegistryKey, DrfLocationValueName, String.Empty))
            ' Falls back to the types folder under whatever GetLonWorksPath resolves.
            If String.IsNullOrEmpty(commonDrfPath) Then commonDrfPath = Path.Combine(GetLonWorksPath(), DefaultDrfLocation)
            Return commonDrfPath
        End Function

        Public Shared Function GetCommonDrfFolders() As List(Of String)
            Return GetDrfFolders(GetCommonDrfPath())
        End Function

        ''' <summary>
        ''' Returns an empty list for an empty or nonexistent path. Otherwise it returns the root
        ''' first, then each subdirectory at any depth that directly contains at least one .typ
        ''' file.
        ''' </summary>
        Public Shared Function GetDrfFolders(path As String) As List(Of String)
            Dim folders As New List(Of String)
            If Not String.IsNullOrEmpty(path) AndAlso Directory.Exists(path) Then
                If Directory.GetFiles(path, "*.typ").Length > 0 Then folders.Add(path)
                For Each folder As String In Directory.GetDirectories(path, "*", SearchOption.AllDirectories)
                    If Directory.GetFiles(folder, "*.typ").Length > 0 Then folders.Add(folder)
                Next
            End If
            Return folders
        End Function

    End Class
End Namespace
