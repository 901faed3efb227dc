' Reads the local machine registry to learn whether an external emulator is installed, where its
' executable is, and which version it reports. Both registry readers look in the 64-bit view first
' and fall back to the 32-bit view. They swallow any exception and return a default string
' instead. The installed check relies only on the executable path lookup.
Imports System.IO
Imports Microsoft.Win32

Public NotInheritable Class EmulatorApplicationHelper

    '*********************************************************************************************
    ' Class members

    Private Const UninstallKeyPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"

    '*********************************************************************************************
    ' Class methods

    Public Shared Function IsSoftEclypseEmulatorInstalled() As Boolean

        ' Installed means the ExecPath value was found and is non-empty, so a key that exists
        ' without that value counts as not installed.
        Return Not String.IsNullOrEmpty(GetSoftEclypseEmulatorPath())
    End Function

    Public Shared Function GetSoftEclypseDisplayName() As String

        Return Info.Odm.OdmInfo.ExternalEmulatorProductName
    End Function

    Public Shared Function GetSoftEclypseDisplayVersion() As String

        Dim regkey As String = String.Format("{0}\{1}", UninstallKeyPath, Info.Odm.OdmInfo.ExternalEmulatorInstallationId)
        Dim regvalueName As String = "DisplayVersion"
        Dim key As RegistryKey = Nothing
        ' This default is returned when neither view has the key, when the key lacks
        ' DisplayVersion, or when any exception occurs.
        Dim result As String = "Not installed"
        Try

            ' Opening the 64-bit view explicitly lets a 32-bit process see keys written under the
            ' 64-bit hive, and the 32-bit view is tried only if that fails.
            key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64).OpenSubKey(regkey, False)

            If (key Is Nothing) Then

                key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(regkey, False)
            End If

            If (key IsNot Nothing) Then

                ' All key is present. get product version
                result = key.GetValue(regvalueName, result).ToString()
            End If
        Catch ex As Exception
        Finally
            If (key IsNot Nothing) Then

                key.Close()
            End If
        End Try

        Return result
    End Function

    Public Shared Function GetSoftEclypseEmulatorPath() As String

        Dim regkey As String = String.Format("SOFTWARE\{0}\EC-gfxEmulator", Info.Odm.OdmInfo.CompanyName)
        Dim regvalueName As String = "ExecPath"
        Dim key As RegistryKey = Nothing
        ' The empty default is what makes IsSoftEclypseEmulatorInstalled return False whenever the
        ' lookup fails.
        Dim result As String = String.Empty
        Try

            key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64).OpenSubKey(regkey, False)

            If (key Is Nothing) Then

                key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(regkey, False)
            End If

            If (key IsNot Nothing) Then

                ' All key is present. get exec path
                result = key.GetValue(regvalueName, result).ToString()
            End If
        Catch ex As Exception
        Finally
            ' The key is closed whichever view opened it, even after an exception.
            If (key IsNot Nothing) Then

                key.Close()
            End If
        End Try

        Return result
    End Function
End Class
