Imports System.IO
Imports System.Runtime.InteropServices

Imports Microsoft.Win32

Namespace Tools
    ''' <summary>
    ''' This methods will manage some operations on <see cref="System.IO.Path"/> objects.
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class FileSystem

#Region "Imports "

        Private Const WindowsAssociationChanged As Integer = &H8000000
        Private Const WindowsIdList As Integer = &H0

        <DllImport("shell32.dll")> _
        Private Shared Sub SHChangeNotify(ByVal wEventId As Integer, ByVal uFlags As Integer, _
                                          ByVal dwItem1 As Integer, ByVal dwItem2 As Integer)
        End Sub

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Do not allow instance creation for this static class.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub New()
            ' Do nothing.
        End Sub

#End Region

#Region "Public methods"

        ''' <summary>
        ''' This method creates a relative path from one file or folder to another.
        ''' </summary>
        ''' <param name="fullPath">The absolute path you are starting from.</param>
        ''' <param name="basePath">The absolute path you wish to finish at.</param>
        ''' <returns>A relative path. This path is not guaranteed to resolve to the same path on different
        ''' machines.</returns>
        ''' <exception cref="UriFormatException">Thrown when the either file paths cannot be parsed.</exception>
        ''' <remarks>The following information comes from Microsoft. Please see 
        ''' http://www.codeproject.com/KB/cpp/relative_paths.aspx for further details or to provide feedback.</remarks>
        Public Shared Function GetRelativePath(ByVal fullPath As String, ByVal basePath As String) As String
            'Calculate the relative path from the relativeTo path to the path path. Relitive
            'path calculation works as follows:
            'path =c:\top\bottom\file.txt  relativeTo=c:\top  relative path = .\bottom\file.txt
            'path =c:\top\bottom\file.txt  relativeTo=c:\top\side  relative path = ..\bottom\file.txt
            Dim relativePath As String

            ' Ensure that we compare similar path pairs.
            Dim directorySeparator As String = System.IO.Path.DirectorySeparatorChar
            ' A trailing separator is added to both paths so the prefix test matches whole
            ' segments: c:\top\ is not a prefix of c:\topper\.
            If (Not fullPath.EndsWith(directorySeparator)) Then
                fullPath += directorySeparator
            End If
            If (Not basePath.EndsWith(directorySeparator)) Then
                basePath += directorySeparator
            End If

            ' The result leads from basePath to fullPath. When fullPath lies under basePath, the
            ' rest follows ".\": c:\top\bottom\file.txt against c:\top gives .\bottom\file.txt,
            ' and equal paths give ".\". Case is ignored.
            If fullPath.StartsWith(basePath, StringComparison.InvariantCultureIgnoreCase) Then
                fullPath = fullPath.Remove(0, basePath.Length)
                Return "." & directorySeparator & fullPath.TrimEnd(directorySeparator)
            End If

            ' Trailing separators are removed so LastIndexOf finds the separator before the last
            ' segment.
            basePath = basePath.TrimEnd(directorySeparator)
            fullPath = fullPath.TrimEnd(directorySeparator)

            ' Base path can be found.
            relativePath = ""
            Dim copiedBasePath As String = basePath
            ' Each pass drops the last segment from the copy of basePath and adds one "..\". The
            ' loop ends when no separator remains past the first character.
            Dim index = copiedBasePath.LastIndexOf(directorySeparator)
            While index > 0
                copiedBasePath = copiedBasePath.Substring(0, index)
                relativePath &= ".." & directorySeparator

                If String.Equals(fullPath, copiedBasePath, StringComparison.InvariantCultureIgnoreCase) OrElse _
                    fullPath.StartsWith(copiedBasePath & directorySeparator, StringComparison.InvariantCultureIgnoreCase) Then
                    If String.Equals(fullPath, copiedBasePath, StringComparison.InvariantCultureIgnoreCase) Then
                        ' fullPath is the ancestor itself, so the result is the ".." run without
                        ' its final separator. For example, c:\top against c:\top\side gives "..".
                        Return relativePath.Substring(0, relativePath.Length - 1)
                    End If
                    ' Find relative path tracking.
                    Dim pathToReplace As String = copiedBasePath & IIf( _
                        String.Equals(fullPath, copiedBasePath, StringComparison.InvariantCultureIgnoreCase), "", _
                        directorySeparator)
                    ' The ancestor and its separator are removed: c:\top\bottom\file.txt against
                    ' c:\top\side gives ..\bottom\file.txt.
                    fullPath = fullPath.Remove(0, pathToReplace.Length)
                    Return relativePath & fullPath
                End If
                index = copiedBasePath.LastIndexOf(directorySeparator, copiedBasePath.Length - 1)
            End While

            ' Paths with no common ancestor, such as paths on different drives, return fullPath
            ' unchanged apart from trailing separators.
            Return fullPath
        End Function

        ''' <summary>
        ''' This method creates a full path from a relative path and a base path.
        ''' </summary>
        ''' <param name="relativePath">The relative path you wish to convert to a full path.</param>
        ''' <param name="basePath">The absolute path you wish to take the relative path from.</param>
        ''' <returns>An absolute path.</returns>
        ''' <exception cref="UriFormatException">Thrown when the either file paths cannot be parsed.</exception>
        ''' <remarks></remarks>
        Public Shared Function GetFullPath(ByVal relativePath As String, ByVal basePath As String) As String
            Dim pathParts() As String

            Dim directorySeparator As String = System.IO.Path.DirectorySeparatorChar
            ' Ensure that we are not in the case of an absolute path definition.
            If (relativePath.Contains(":")) Then
                ' Any colon, as in a drive letter, marks the path as absolute, and it is returned
                ' as given.
                Return relativePath
            End If

            ' Forward slashes count as separators, and trailing separators are removed from both
            ' inputs, except the one after a drive's volume separator, so c:\ stays the root.
            basePath = basePath.Replace("/", directorySeparator)
            basePath = basePath.TrimEnd(directorySeparator)
            If basePath.EndsWith(System.IO.Path.VolumeSeparatorChar) Then
                basePath &= directorySeparator
            End If

            relativePath = relativePath.Replace("/", directorySeparator)
            relativePath = relativePath.TrimEnd(directorySeparator)

            Dim fullPath As String = basePath

            ' Empty segments are dropped, so a leading or doubled separator does not root the
            ' path. Directory.GetParent works on the string, so the folders need not exist. Base
            ' c:\top\side with ..\bottom\file.txt gives c:\top\bottom\file.txt.
            pathParts = relativePath.Split(New Char() {directorySeparator}, StringSplitOptions.RemoveEmptyEntries)

            For Each part As String In pathParts
                ' '..' means move up... so go up in the path.
                If part = ".." Then
                    ' Just take the direct parent path.
                    fullPath = IO.Directory.GetParent(fullPath).FullName
                Else
                    ' When the source path is a relative path.
                    fullPath = System.IO.Path.Combine(fullPath, part)
                End If
            Next

            fullPath = fullPath.TrimEnd(directorySeparator)

            Return fullPath
        End Function

#Region "Specific paths"

        ''' <summary>
        ''' This method will replace all invalid &lt;see cref="System.IO.Path.InvalidPathChars">path chars&lt;/see> 
        ''' found in the path by the specified replace character.
        ''' </summary>
        ''' <param name="path">The path which will be modified.</param>
        ''' <param name="replaceCharacter">The character that will replace all invalid path chars in the path.
        ''' </param>
        ''' <returns>The modified path.</returns>
        ''' <remarks></remarks>
        Public Shared Function ReplaceInvalidPathChars(ByVal path As String, ByVal replaceCharacter As Char) As String
            Dim currentChar As Char
            ' The invalid path characters do not include the separators or the colon, so a full
            ' path keeps its structure.
            For Each currentChar In System.IO.Path.GetInvalidPathChars()
                path = path.Replace(currentChar, replaceCharacter)
            Next

            Return path
        End Function

        ''' <summary>
        ''' This method will replace all invalid file name chars found in the path by the specified 
        ''' replace character.
        ''' </summary>
        ''' <param name="path">The path which will be modified.</param>
        ''' <param name="replaceCharacter">The character that will replace all invalid file name chars in the path.
        ''' </param>
        ''' <returns>The modified path.</returns>
        ''' <remarks></remarks>
        Public Shared Function ReplaceInvalidFilenameChars(ByVal path As String, _
                                                           ByVal replaceCharacter As Char) As String
            Dim currentChar As Char
            ' The invalid file name characters include both separators and the colon. Pass a
            ' single name here, not a full path.
            For Each currentChar In System.IO.Path.GetInvalidFileNameChars()
                path = path.Replace(currentChar, replaceCharacter)
            Next

            Return path
        End Function

#End Region

#Region "File associations"

        ''' <summary>
        ''' Create a file association for the specified extension and application.
        ''' </summary>
        ''' <param name="extension">The extension concerned by the file association.</param>
        ''' <param name="applicationName">The application name to link the file extension with.</param>
        ''' <param name="description">The description of the file association.</param>
        ''' <param name="exeProgram">The executable file to execute when the file association use is 
        ''' executed.</param>
        ''' <exception cref="System.Security.SecurityException">If the user does not have sufficient security 
        ''' permissions to read the key.</exception>
        ''' <exception cref="ObjectDisposedException">If the RegistryKey has been closed (See Close(). </exception>
        ''' <remarks>Due to System.Security.Permissions.RegistryPermission.</remarks>
        Public Shared Sub CreateFileAssociation(ByVal extension As String, ByVal applicationName As String, _
                                                ByVal description As String, ByVal exeProgram As String)
            If Not extension.StartsWith(".") Then
                extension = "." & extension
            End If

            Dim extRegKey As RegistryKey = Nothing
            Dim appRegKey As RegistryKey = Nothing
            Dim commandRegKey As RegistryKey = Nothing
            Try
                ' "HKEY_CLASSES_ROOT\.pbl"
                extRegKey = Registry.ClassesRoot.CreateSubKey(extension)
                ' The extension key's default value names the application key, and
                ' DeleteFileAssociation reads it back to find what to remove.
                extRegKey.SetValue("", applicationName)

                ' "HKEY_CLASSES_ROOT\PBLFile"
                appRegKey = Registry.ClassesRoot.CreateSubKey(applicationName)
                appRegKey.SetValue("", description)

                ' "HKEY_CLASSES_ROOT\PBLFile\Shell\Open\Command"
                commandRegKey = Registry.ClassesRoot.CreateSubKey(applicationName + "\Shell\Open\Command")
                ' %1 is quoted so a file path with spaces reaches the program as one argument.
                commandRegKey.SetValue("", exeProgram & " ""%1""")
            Finally
                ' Keys are closed even when a write throws. In that case the change notice below
                ' is skipped.
                If extRegKey IsNot Nothing Then
                    extRegKey.Close()
                End If
                If appRegKey IsNot Nothing Then
                    appRegKey.Close()
                End If
                If commandRegKey IsNot Nothing Then
                    commandRegKey.Close()
                End If
            End Try
            SHChangeNotify(WindowsAssociationChanged, WindowsIdList, 0, 0)
        End Sub

        ''' <summary>
        ''' Delete the file association with the specified extension.
        ''' </summary>
        ''' <param name="extension">The extension to delete the file association for.</param>
        ''' <exception cref="System.Security.SecurityException">If the user does not have sufficient security 
        ''' permissions to read the key.</exception>
        ''' <exception cref="ObjectDisposedException">If the RegistryKey has been closed (See Close(). </exception>
        ''' <remarks>Due to System.Security.Permissions.RegistryPermission.</remarks>
        Public Shared Sub DeleteFileAssociation(ByVal extension As String)
            If Not extension.StartsWith(".") Then
                extension = "." & extension
            End If

            Dim extRegKey As RegistryKey = Nothing
            Try
                extRegKey = Registry.ClassesRoot.OpenSubKey(extension)
                If extRegKey IsNot Nothing Then
                    ' Deleting the application key also removes the association for any other
                    ' extension that names it.
                    Dim applicationName As String = extRegKey.GetValue("")
                    If Not String.IsNullOrEmpty(applicationName) Then
                        ' DeleteSubKeyTree throws ArgumentException when the key is already gone,
                        ' and the extension key then stays.
                        Registry.ClassesRoot.DeleteSubKeyTree(applicationName)
                    End If
                End If
            Finally
                If extRegKey IsNot Nothing Then
                    extRegKey.Close()
                End If
            End Try
            ' False means a missing extension key raises no error.
            Registry.ClassesRoot.DeleteSubKey(extension, False)
            ' Notify Windows about that change.
            SHChangeNotify(WindowsAssociationChanged, WindowsIdList, 0, 0)
        End Sub

        ''' <summary>
        ''' Check whether the file association with the specified extension exists.
        ''' </summary>
        ''' <param name="extension">The extension to check for.</param>
        ''' <returns>True, when the exception exists. Otherwise false.</returns>
        ''' <exception cref="System.Security.SecurityException">If the user does not have sufficient security 
        ''' permissions to read the key.</exception>
        ''' <exception cref="ObjectDisposedException">If the RegistryKey has been closed (See Close(). </exception>
        ''' <remarks>Due to System.Security.Permissions.RegistryPermission.</remarks>
        Public Shared Function IsFileAssociationExists(ByVal extension As String) As Boolean
            If Not extension.StartsWith(".") Then
                extension = "." & extension
            End If

            Dim extRegKey As RegistryKey = Nothing
            Try
                ' Only the extension key is checked; its application key and command may still be
                ' missing.
                extRegKey = Registry.ClassesRoot.OpenSubKey(extension)
                Return (extRegKey IsNot Nothing)
            Finally
                If extRegKey IsNot Nothing Then
                    extRegKey.Close()
                End If
            End Try
        End Function

#End Region

#Region "Files"

        ''' <summary>
        ''' This method tries to get the first file that match a specific path pattern.<br/>Any '*' characters 
        ''' contained in the file name will be considered as wildcards and can match zero or more characters, 
        ''' even "invalid" path characters.
        ''' </summary>
        ''' <param name="fileNamePattern">The filename pattern to check.</param>
        ''' <returns>The first matching file name when found. Otherwise a {empty} filename.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetFirstFileNameFromPattern(ByVal fileNamePattern As String) As String
            If String.IsNullOrEmpty(fileNamePattern) Then
                Return String.Empty
            End If
            ' Check whether we have valid characters for the directory name.
            If Not IO.Directory.Exists(Path.GetDirectoryName(fileNamePattern)) Then
                Return String.Empty
            End If

            Dim files() As String = _
                IO.Directory.GetFiles(Path.GetDirectoryName(fileNamePattern), Path.GetFileName(fileNamePattern))
            If files.Length = 0 Then
                Return String.Empty
            End If

            ' GetFiles guarantees no order, so this is whichever match the file system lists
            ' first.
            Return files(0)
        End Function

#End Region

#Region "Invalid filename chars"

        ''' <summary>
        ''' This method returns all invalid file name chars contained in a string separated by a comma (, ).
        ''' </summary>
        ''' <returns>All invalid file name characters separated by a comma (, ) and without control chars.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetInvalidFileNameCharsString() As String
            Return GetInvalidFileNameCharsString(",")
        End Function

        ''' <summary>
        ''' This method returns all invalid file name chars contained in a string separated by a specific 
        ''' separator.
        ''' </summary>
        ''' <returns>All invalid file name characters separated by the specified separator and without control 
        ''' chars.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetInvalidFileNameCharsString(ByVal separator As String) As String
            Dim array() As Char = IO.Path.GetInvalidFileNameChars
            Dim target As String = String.Empty

            For Each element As Char In array
                ' Control characters are not wanted.
                If Char.IsControl(element) Then
                    Continue For
                End If

                ' Saves the string representation of the char followed by the separator.
                target = target & CStr(element) & separator & " "
            Next

            ' Each kept character is followed by the separator and a space. Trim drops the last
            ' space and TrimEnd drops the last separator: with "," and the characters < and >, "<,
            ' >, " becomes "<, >".
            Return target.Trim().TrimEnd((separator & "").ToCharArray())
        End Function

#End Region

#End Region

    End Class
End Namespace
