' Console tool that inspects Niagara installation folders under a base path by reading the
' vendorVersion attribute of meta-inf/module.xml inside module jars. Main parses -key=value
' switches into locals, runs one of four commands, and reports through stdout and the process exit
' code. find lists folders whose baja jar version falls in a range. isInstall and upgradeVersion
' decide whether a candidate module version is newer than the installed one, and baseVersion
' prints the baja version. Every version lookup goes through GetJarVersion, with pathJar building
' the base\folder\modules\module.jar path.
Imports System.Xml
Imports System.IO

Module NiagaraVersions

    '###########################################
    'Checks niagara installations and the
    'versions of their modules.
    '-b is the base path
    '-v is the lowest version to accept
    '-maxv is the highest version to accept
    '-example 1 - niagaraVersions -c=find 
    ' -b=c:\niagara -v=3.5.39
    '-example 2 - niagaraVersions -c=isInstall 
    ' -b=c:\niagara -s=niagara-3.5.39 
    ' -m=lonworks -v=3.5.39
    Sub Main(ByVal args as string())

        ' GetCommandLineArgs also returns the executable path first; it has no leading dash, so
        ' the loop below skips it.
        Dim arguments() As String = Environment.GetCommandLineArgs()

        'arguments
        'base path of all niagara versions
        Dim vBase As String
        'module name
        Dim vModule As String
        'command
        'find: finds all niagara folders having
        'versions from vVersion up to vMaxVersion
        Dim vCommand As String
        'sub folder
        Dim vSubFolder As String
        'version path of the niagara folder
        Dim vVersionPath As String
       
        Dim vVersion As Version = Nothing
        Dim vMaxVersion As Version
        Dim bMinAndMaxEqual As Boolean
        ' Exit code contract: 0 means success with nothing to install, 1 means the candidate
        ' should be installed, 2 means the module jar is absent for upgradeVersion, and -1 means
        ' an error, which also prints usage.
        Dim iReturnCode As Integer = 0

        'intitialize
        vCommand = Nothing
        vBase = Nothing
        vVersionPath = Nothing
        vSubFolder = Nothing
        vModule = Nothing
        ' Default upper bound that any realistic version compares below, so -maxv is optional;
        ' e.g. 3.5.39 against 1000.0 is lower on the major part.
        vMaxVersion = New Version(1000, 0)
        ' True restricts find to folders whose major.minor equals that of -v; the -a switch clears
        ' it so any version in the range is accepted.
        bMinAndMaxEqual = True

        Dim arg As String
        Dim argParts As String()
        Dim key As String
        Dim value As String
        Dim folders As String()

        'iterate through the arguments
        For Each arg In arguments
            'is an argument
            If arg.StartsWith("-") Then
                ' Splitting on '=' gives key and value, e.g. "-v=3.5.39" yields "-v" and "3.5.39".
                ' A bare switch like "-a" yields one part and an empty value, and a value
                ' containing another '=' yields more than two parts and is also left empty.
                argParts = arg.Split("="c)
                value = String.Empty
                If argParts.Length = 2 Then
                    value = argParts(1)
                End If
                ' Drops the leading dash, so "-maxv" becomes "maxv"; unknown keys fall through the
                ' Select silently.
                key = argParts(0).Substring(1)
                Select Case key
                    Case "a"
                        bMinAndMaxEqual = False
                    Case "c"
                        ' String.Equals makes matching case-sensitive; an unknown command records
                        ' -1, but parsing continues, so later argument errors are still printed.
                        If String.Equals(value, "find") Or _
                           String.Equals(value, "isInstall") Or _
                            String.Equals(value, "upgradeVersion") Or _
                             String.Equals(value, "baseVersion") Then
                            vCommand = value
                        Else
                            Console.Error.WriteLine("ERROR: Command unknown")
                            iReturnCode = -1
                        End If
                    Case "b"
                        ' Validated at parse time so commands can assume the folder exists; a
                        ' missing path sets -1, and no command then runs.
                        If Directory.Exists(value) Then
                            vBase = value
                        Else
                            Console.Error.WriteLine("ERROR: Base path does not exist")
                            iReturnCode = -1
                        End If
                    Case "p"
                        If Directory.Exists(value) Then
                            vVersionPath = value
                        Else
                            Console.Error.WriteLine("ERROR: Path does not exist")
                            iReturnCode = -1
                        End If
                    Case "v"
                        Try
                            ' System.Version needs at least major.minor; text like "3" or "abc"
                            ' throws and is reported as invalid.
                            vVersion = New Version(value)
                        Catch
                            Console.Error.WriteLine("ERROR: Invalid version")
                            iReturnCode = -1
                        End Try
                    Case "maxv"
                        Try
                            vMaxVersion = New Version(value)
                        Catch
                            Console.Error.WriteLine("ERROR: Invalid maximum version")
                            iReturnCode = -1
                        End Try
                    Case "s"
                        vSubFolder = value
                    Case "m"
                        vModule = value
                End Select
            End If
        Next

        'a command is required
        If vCommand Is Nothing Then iReturnCode = -1

        ' Any parse error or missing -c skips command execution and goes straight to the usage
        ' text.
        If iReturnCode <> -1 Then
            Try
                Select Case vCommand
                    Case "find"
                        If vBase Is Nothing Or vVersion Is Nothing Then
                            Console.Error.WriteLine("ERROR: Base path or version not specified")
                            iReturnCode = -1
                        Else
                            ' vMaxVersion and bMinAndMaxEqual carry the optional -maxv and -a
                            ' switches; each matching folder name is printed on its own line.
                            folders = FindNiagaraFolders(vBase, vVersion, vMaxVersion, bMinAndMaxEqual)
                            Dim folder As String
                            For Each folder In folders
                                Console.WriteLine(folder)
                            Next
                        End If
                    ' Requires the installed jar to exist; exit code 1 tells a calling script to
                    ' install, while 0 means the installed copy is equal, newer, or from a
                    ' different major.minor line.
                    Case "isInstall"
                        'return 1 if to be installed
                        If vBase Is Nothing Or vVersion Is Nothing Or _
                           vSubFolder Is Nothing Or vModule Is Nothing Or _
                           Not File.Exists(pathJar(vBase, vSubFolder, vModule)) Then
                            Console.Error.WriteLine("ERROR: Base path or subFolder or module not specified")
                            iReturnCode = -1
                        Else
                            If isInstall(vBase, vSubFolder, vModule, vVersion) Then
                                iReturnCode = 1
                            End If
                        End If
                    Case "upgradeVersion"
                        If vVersionPath Is Nothing Or vVersion Is Nothing Or _
                         vModule Is Nothing Then
                            Console.Error.WriteLine("ERROR: Base path or subFolder or module not specified")
                            iReturnCode = -1
                        Else
                            ' Here -p names one installation folder directly instead of base plus
                            ' subfolder; a missing jar is reported with code 2 rather than as an
                            ' error, so no usage is printed.
                            If Not File.Exists(vVersionPath & "\modules\" & vModule & ".jar") Then
                                iReturnCode = 2
                            Else
                                'return 1 if to be installed
                                If upgradeVersion(vVersionPath, vModule, vVersion) Then
                                    iReturnCode = 1
                                End If
                            End If
                        End If
                    Case "baseVersion"
                        If vBase Is Nothing Or vSubFolder Is Nothing Or _
                         Not File.Exists(pathJar(vBase, vSubFolder, "baja")) Then
                            Console.Error.WriteLine("ERROR: baja module not found in basePath and subFolder")
                            iReturnCode = -1
                        Else
                            ' Prints the version of the baja module, the same module find uses to
                            ' version a folder.
                            Console.WriteLine(GetJarVersion(vBase, vSubFolder, "baja"))
                        End If
                End Select
            Catch
                ' Exceptions from jar reading or version parsing, e.g. a jar without a parsable
                ' vendorVersion, end as a -1 exit with usage.
                iReturnCode = -1
            End Try
        End If

        If iReturnCode = -1 Then
            Console.Error.WriteLine()
            Console.Error.WriteLine( _
             "USAGE: To find niagara subFolders having minimal version --- niagaraVersions -c=find -b=c:\niagara -v=3.5.39")
            Console.Error.WriteLine( _
            "USAGE: To determine if candidate module with given version is to be installed --- niagaraVersions -c=isInstall -b=c:\niagara -s=niagara-3.5.39 -m=lonworks -v=3.5.39")
        End If
        ' Exiting through Environment.Exit is what hands the return code to the calling process.
        Environment.Exit(iReturnCode)
    End Sub

    ''' <summary>
    ''' Only a newer candidate within the same major.minor line counts: installed 3.5.39 with
    ''' candidate 3.5.40 returns True, while candidate 3.6.1 returns False because the minor parts
    ''' differ.
    ''' </summary>
    Private Function isInstall(ByVal base As String, _
                                ByVal niagaraFolder As String, _
                                 ByVal moduleName As String, _
                                  ByVal candidateVersion As Version) As Boolean
        Dim foundVersion As Version = GetJarVersion(base, niagaraFolder, moduleName)
        'version is found and base, niagara version major and minor are same and
        'the installed version is smaller than the candidate version
        If foundVersion IsNot Nothing AndAlso _
         (candidateVersion.Major = foundVersion.Major And _
          candidateVersion.Minor = foundVersion.Minor) AndAlso _
           Compare(foundVersion, candidateVersion) < 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Unlike isInstall, this crosses major.minor lines: installed 3.5.39 with candidate 3.6.1
    ''' returns True, and an equal or older candidate returns False.
    ''' </summary>
    Private Function upgradeVersion(ByVal fullPath As String, _
                       ByVal moduleName As String, _
                        ByVal candidateVersion As Version) As Boolean
        Dim foundVersion As Version = GetJarVersion(fullPath & "\modules\" & moduleName & ".jar")
        If foundVersion IsNot Nothing AndAlso _
           Compare(foundVersion, candidateVersion) < 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Convenience overload that always applies the same-major.minor filter.
    ''' </summary>
    Private Function FindNiagaraFolders(ByVal base As String, _
                       ByVal minVersion As Version, _
                        ByVal maxVersion As Version) As String()
        Return FindNiagaraFolders(base, minVersion, maxVersion, True)
    End Function

    ''' <summary>
    ''' Scans the immediate subfolders of base and versions each one by its modules\baja.jar. Bounds
    ''' are inclusive, so a folder at exactly minVersion or maxVersion is kept. Example: min 3.5.39
    ''' and max 1000.0 keep 3.5.40, but with the filter on they drop 3.6.1.
    ''' </summary>
    Private Function FindNiagaraFolders(ByVal base As String, _
                       ByVal minVersion As Version, _
                        ByVal maxVersion As Version, _
                         ByVal isMajorAndMinorEqual As Boolean) As String()
        Dim arrAlNiagaraFolders As New ArrayList
        Dim niagaraFolderDirectory As String
        Dim niagaraFolder As String
        Dim vVersion As Version
        For Each niagaraFolderDirectory In Directory.GetDirectories(base)
            ' Only the last path segment is kept, since the output and GetJarVersion expect a
            ' folder name relative to base.
            niagaraFolder = Path.GetFileName(niagaraFolderDirectory)
            ' A folder without a baja jar or with an unreadable version throws inside
            ' GetJarVersion; the empty Catch just leaves that folder out.
            Try
                vVersion = GetJarVersion(base, niagaraFolder, "baja")
                If vVersion IsNot Nothing AndAlso _
                     Compare(vVersion, minVersion) >= 0 AndAlso _
                      Compare(vVersion, maxVersion) <= 0 Then
                    If isMajorAndMinorEqual Then
                        If minVersion.Major = vVersion.Major And _
                         minVersion.Minor = vVersion.Minor Then
                            arrAlNiagaraFolders.Add(niagaraFolder)
                        End If
                    Else
                        arrAlNiagaraFolders.Add(niagaraFolder)
                    End If
                End If
            Catch
            End Try
        Next
        ' ArrayList holds Objects, so ToArray with the String type builds a typed array the cast
        ' accepts; no matches gives an empty array.
        Return DirectCast(arrAlNiagaraFolders.ToArray(GetType(String)), String())
    End Function

    ''' <summary>
    ''' Reads the installed module version, then defers to the two-version overload; a negative
    ''' result means the installed version is older.
    ''' </summary>
    Private Function Compare(ByVal base As String, _
                              ByVal niagaraFolder As String, _
                               ByVal moduleName As String, _
                                ByVal version As Version) As Integer
        Return Compare(GetJarVersion(base, niagaraFolder, moduleName), version)
    End Function

    ''' <summary>
    ''' Version.CompareTo orders by major, minor, build, then revision, and an absent component
    ''' ranks below zero, so 3.5 sorts before 3.5.0.
    ''' </summary>
    Private Function Compare(ByVal version1 As Version, _
                               ByVal version2 As Version) As Integer
        Return version1.CompareTo(version2)
    End Function


    Private Function GetJarVersion(ByVal baseFolder As String, _
                                    ByVal niagaraFolder As String, _
                                     ByVal moduleName As String) As Version
        Return GetJarVersion(pathJar(baseFolder, niagaraFolder, moduleName))
    End Function

    ''' <summary>
    ''' Returns the vendorVersion attribute of the jar's meta-inf/module.xml parsed as a Version. A
    ''' missing file, entry or attribute leaves the text Nothing, and the Version constructor then
    ''' throws, which the callers catch.
    ''' </summary>
    Private Function GetJarVersion(ByVal path As String) As Version
        Dim sVendorVersion As String = Nothing
        If (File.Exists(path)) Then

            Using zip As ICSharpCode.SharpZipLib.Zip.ZipInputStream = New ICSharpCode.SharpZipLib.Zip.ZipInputStream(File.OpenRead(path))

                ' ZipInputStream is forward-only, so entries are read in order until the
                ' descriptor is found or the stream ends.
                Dim zipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry = zip.GetNextEntry

                While (zipEntry IsNot Nothing AndAlso _
                        (Not String.Equals(zipEntry.Name, _
                         "meta-inf/module.xml", _
                          StringComparison.InvariantCultureIgnoreCase)))
                    zipEntry = zip.GetNextEntry()
                End While

                ' IsFile excludes a directory entry that carries the same name.
                If zipEntry IsNot Nothing AndAlso zipEntry.IsFile Then
                    Try
                        Dim xmlDoc As XmlDocument = New XmlDocument
                        ' Setting it to Nothing stops the descriptor from resolving external DTDs
                        ' or entities.
                        xmlDoc.XmlResolver = Nothing
                        ' Loading from the zip stream reads only the current entry's uncompressed
                        ' data.
                        xmlDoc.Load(zip)
                        ' SelectSingleNode("module") matches the root element; a missing element
                        ' or attribute throws NullReferenceException, which is swallowed below, so
                        ' the version stays Nothing.
                        sVendorVersion = _
                        xmlDoc.SelectSingleNode("module").Attributes("vendorVersion").Value
                    Catch ex As Exception
                    End Try
                End If
                zip.Close()
            End Using
        End If
        Return New Version(sVendorVersion)
    End Function


    '###################################
    'Returns the full path to a niagara file
    '- baseFolder like C:\niagara
    '- niagaraFolder like niagara-3.5.39
    '- moduleName like lonworks
    Private Function pathJar(ByVal baseFolder As String, _
                              ByVal niagaraFolder As String, _
                                ByVal moduleName As String) As String
        ' Example: C:\niagara, niagara-3.5.39 and lonworks give
        ' C:\niagara\niagara-3.5.39\modules\lonworks.jar; the parts are joined with backslashes
        ' without checking whether the file exists.
        Return baseFolder & "\" & niagaraFolder & "\modules\" & moduleName & ".jar"
    End Function

End Module
