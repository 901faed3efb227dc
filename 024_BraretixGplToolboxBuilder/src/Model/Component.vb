' Holds a toolbox project: its assembly metadata, its namespace and its list of groups
' (Container), each of which holds snippets. The project is saved to the project file with a
' SoapFormatter. AddNewContainer, RemoveContainer, AddNewSnipet and RemoveSnipet change the lists,
' attach or detach the rename handlers, and raise ObjectAdded or ObjectRemoved. Those handlers
' keep group names unique, and keep snippet names and snippet files unique across the whole
' toolbox. ExpandVariables substitutes the metadata into {Toolbox.*} placeholders. HasChanged
' compares a fresh serialization of the current state with the saved file.
Imports System.IO
Imports Braretix
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.CodeDom.Compiler
Imports Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports Braretix.Shared.Runtime

Namespace Model

    ''' <summary>
    ''' Component class, that represents the "toolbox" and contains the containers, etc.
    ''' </summary>
    <Serializable()> _
    Public Class Component
        Inherits ProgramaticObject

#Region " Properties "

        ''' <summary>
        ''' Each XmlElementName attribute gives the element name the field is stored under, which
        ''' can differ from the field name; for example m_Containers is stored as Groups.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("CompanyName")> _
        Private m_Company As String
        <Braretix.Shared.Serialization.XmlElementName("CompanyCopyrights")> _
        Private m_Copyright As String
        <Braretix.Shared.Serialization.XmlElementName("CompanyTradeMark")> _
        Private m_TradeMark As String
        <Braretix.Shared.Serialization.XmlElementName("ProjectTitle")> _
        Private m_Title As String
        <Braretix.Shared.Serialization.XmlElementName("NameSpace")> _
        Private m_NameSpace As String
        ''' <summary>
        ''' The groups of the toolbox. Every group lookup and every snippet uniqueness check walks
        ''' this list.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("Groups")> _
        Private m_Containers As ContainerCollection

        ''' <summary>
        ''' The path is not serialized, so a loaded project has Nothing here until File is set. Save
        ''' and HasChanged depend on it.
        ''' </summary>
        <NonSerialized(), Browsable(False)> _
        Private m_File As String

        ''' <summary>
        ''' OptionalField lets project files without a Version element still deserialize, leaving
        ''' this Nothing. ExpandVariables appends String.Empty so that Nothing becomes empty text.
        ''' </summary>
        <Braretix.Shared.Serialization.XmlElementName("Version"), OptionalField()> _
        Private m_Version As String

#Region " Company Information "

        <Category("Assembly"), Description("Your company's name")> _
        Public Property Company() As String
            Get
                If Not String.IsNullOrEmpty(m_Company) Then
                    Return m_Company
                Else
                    Return String.Empty
                End If
            End Get
            Set(ByVal Value As String)
                ' Only a real change raises PropertyChanged, so assigning the same value again
                ' notifies no one.
                If m_Company <> Value Then
                    m_Company = Value
                    Me.OnPropertyChanged(New PropertyChangedEventArgs("Company"))
                End If
            End Set
        End Property

#End Region

#Region " Toolbox Information "

        <Category("Assembly"), DisplayName("Description"), Description("Toolbox description")> _
        Public Overrides Property Description() As String
            Get
                If Not String.IsNullOrEmpty(MyBase.Description) Then
                    Return MyBase.Description
                Else
                    Return String.Empty
                End If
            End Get
            Set(ByVal Value As String)
                MyBase.Description = Value
            End Set
        End Property


        <Category("Assembly"), DisplayName("Filename"), Description("Filename of the toolbox dll.  " & _
            "(required field)")> _
        Public Overrides Property ProgramaticName() As String
            Get
                Return MyBase.ProgramaticName
            End Get
            Set(ByVal Value As String)
                ' This name becomes the dll file name through TargetAssemblyName and TargetFile.
                ' The check runs before the base setter, so a rejected value leaves the old name
                ' in place.
                If Value.IndexOfAny(New Char() {"'"c, """"c, "\"c, "/"c, ":"c, "|"c, ">"c, "*"c, "?"c}) >= 0 Then
                    Throw New ArgumentException("The name can't contain any of the following characters: " & Environment.NewLine & "' "" / \ : | < > * ?")
                End If
                MyBase.ProgramaticName = Value
            End Set
        End Property


        <Category("Assembly"), Description("Your company's Copyright text.")> _
        Public Property Copyright() As String
            Get
                If Not String.IsNullOrEmpty(m_Copyright) Then
                    Return m_Copyright
                Else
                    Return String.Empty
                End If
            End Get
            Set(ByVal Value As String)
                If m_Copyright <> Value Then
                    m_Copyright = Value
                    Me.OnPropertyChanged(Nothing)
                End If
            End Set
        End Property


        <Category("Assembly"), Description("Your company's Trademark text.")> _
        Public Property TradeMark() As String
            Get
                If Not String.IsNullOrEmpty(m_TradeMark) Then
                    Return m_TradeMark
                Else
                    Return String.Empty
                End If
            End Get
            Set(ByVal Value As String)
                If m_TradeMark <> Value Then
                    m_TradeMark = Value
                    Me.OnPropertyChanged(Nothing)
                End If
            End Set
        End Property


        <Category("Assembly"), Description("The name shown in the application for this toolbox.")> _
        Public Property Title() As String
            Get
                If Not String.IsNullOrEmpty(m_Title) Then
                    Return m_Title
                Else
                    Return String.Empty
                End If
            End Get
            Set(ByVal Value As String)
                If m_Title <> Value Then
                    m_Title = Value
                    Me.OnPropertyChanged(Nothing)
                End If
            End Set
        End Property


        <Category("General"), Description("A unique name for this toolbox, usually in the form of <CompanyName>.<ToolboxName> " & _
            " (required field)"), DisplayName("Namespace")> _
        Public Property ComponentNamespace() As String
            Get
                Return m_NameSpace
            End Get
            Set(ByVal Value As String)
                ' The pattern is case-insensitive and needs a letter followed by letters, digits
                ' or dots. "MyCompany.MyToolbox" and "a.1" pass; "1Company" and "My_Company" throw
                ' ArgumentException and keep the old value.
                If m_NameSpace <> Value Then

                    'Validate value
                    If Not Regex.Match(Value, "^[a-z]([a-z.0-9]*)$", RegexOptions.IgnoreCase).Success Then
                        Throw New ArgumentException("Name space should start with a letter and contains any combination of " & _
                                         "alphanumeric characters including the dot (.)")
                    End If


                    m_NameSpace = Value
                    Me.OnPropertyChanged(Nothing)
                End If
            End Set
        End Property


        <Browsable(False)> _
        Public Property Containers() As ContainerCollection
            Get
                Return m_Containers
            End Get
            Set(ByVal Value As ContainerCollection)
                m_Containers = Value
            End Set
        End Property


        <Category("General"), Description("Path and filename for this toolbox project file."), DisplayName("Project File"), [ReadOnly](True)> _
        Public Property File() As String
            Get
                Return m_File
            End Get
            Set(ByVal Value As String)
                ' Shown read-only in the property grid but set from code. Save and HasChanged read
                ' it.
                If m_File <> Value Then m_File = Value : Me.OnPropertyChanged(New PropertyChangedEventArgs("File"))
            End Set
        End Property


        <Category("General"), Description("Path and filename for the generated toolbox dll file."), DisplayName("Target File"), [ReadOnly](True)> _
        Public ReadOnly Property TargetFile() As String
            Get
                ' Recomputed on every read, so a rename shows at once. For example,
                ' ProgramaticName "MyToolbox" gives
                ' DesignDirectory\MyToolbox.<ToolboxFileExtension>.
                Return Path.Combine(Utilities.DesignDirectory, TargetAssemblyName & "." & Braretix.Gpl.Model.GeneralSettings.ToolboxFileExtension)
            End Get
        End Property


        <Category("Assembly"), Description("The version of the toolbox. This version could be seen " & _
        "in the Windows properties of the target toolbox file. The format should be " & _
        "Major.Minor.Build.Revision where Build and Revision are optional.")> _
        Public Property Version() As String
            Get
                Return m_Version
            End Get
            Set(ByVal value As String)
                ' System.Version parses and normalizes the text: "1.0" stays "1.0" and "01.2.3"
                ' becomes "1.2.3". A single number such as "1", or a non-numeric part, makes the
                ' constructor throw, and the old value is kept.
                m_Version = (New System.Version(value)).ToString
            End Set
        End Property


        <Browsable(False)> _
        Public ReadOnly Property TargetAssemblyName() As String
            Get
                ' The dll file name without extension, used by TargetFile.
                Return ProgramaticName
            End Get
        End Property

#End Region

#End Region

#Region " Events "

        ''' <summary>
        ''' ObjectAdded and ObjectRemoved carry the group or snippet and are raised after the
        ''' collection has changed, so handlers see the updated lists.
        ''' </summary>
        Public Event ObjectAdded(ByVal sender As Object, ByVal e As ProgramaticObjectEventArgs)
        Public Event ObjectRemoved(ByVal sender As Object, ByVal e As ProgramaticObjectEventArgs)

#End Region

        Public Sub New()
            MyBase.New()
            ' Description and ProgramaticName go through their setters and so get their
            ' validation. The remaining defaults are written straight to the fields, so
            ' construction raises no PropertyChanged for them.
            Me.Description = "New Toolbox"
            Me.ProgramaticName = "MyToolbox"

            m_Company = "My Company"
            ' Uses the current year at creation time, giving "© <year> My Company".
            m_Copyright = "© " & DateTime.Now.Year & " My Company"
            m_Title = "My Toolbox"
            m_NameSpace = "MyCompany.MyToolbox"
            m_Version = "1.0"

            ' Only this constructor creates the group list.
            m_Containers = New ContainerCollection
        End Sub


        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Used when a saved project is deserialized. None of the defaults above are applied
            ' here, so a file without a Version leaves m_Version Nothing.
            MyBase.New(info, context)
        End Sub


        Protected Overrides Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
        End Sub


        Private Sub OnObjectAdded(ByVal e As ProgramaticObjectEventArgs)
            RaiseEvent ObjectAdded(Me, e)
        End Sub


        Private Sub OnObjectRemoved(ByVal e As ProgramaticObjectEventArgs)
            RaiseEvent ObjectRemoved(Me, e)
        End Sub


        Private Sub OnContainerProgramaticNameChanging(ByVal sender As Object, ByVal e As ProgramaticNameCancelEventArgs)
            'A group changed its programatic name
            If e.Cancel Then Exit Sub

            ' Throws instead of setting e.Cancel, so the assignment of the new group name fails
            ' with this exception.
            If Me.GetContainerByName(e.NewValue) IsNot Nothing Then
                Throw New Exception("Group programatic name already in use.")
            End If
        End Sub


        Private Sub OnSnipetProgramaticNameChanging(ByVal sender As Object, ByVal e As ProgramaticNameCancelEventArgs)
            'A snippet changed its programatic name
            If e.Cancel Then Exit Sub

            ' Snippet names are checked across every group, not only the snippet's own. The
            ' message names the group that already holds the name.
            If Me.GetSnippetByName(e.NewValue) IsNot Nothing Then
                Throw New Exception("Snipet programatic name already in use in the group '" & Me.GetSnippetByName(e.NewValue).Parent.ProgramaticName & "'")
            End If
        End Sub


        Private Sub OnSnipetFileNameChanging(ByVal sender As Object, ByVal e As SnippetFileNameCancelEventArgs)
            If e.Cancel Then Exit Sub

            ' A file may back only one snippet in the whole toolbox, whatever the group.
            Dim snip As Snippet = Me.GetSnippetByFileName(e.NewValue)
            If snip IsNot Nothing Then
                Throw New Exception("Snipet file already in use in the group '" & snip.Parent.ProgramaticName & "'")
            End If

        End Sub


        Public Sub AddNewContainer()
            ' The new group gets the first free "Group<n>" name. It is added to the list before
            ' its rename handler is attached.
            Dim c As New Container(Me.GetNextContainerName)
            m_Containers.Add(c)

            ' This handler is what keeps group names unique on later renames.
            AddHandler c.ProgramaticNameChanging, AddressOf Me.OnContainerProgramaticNameChanging
            Me.OnObjectAdded(New ProgramaticObjectEventArgs(c))
        End Sub


        Public Sub RemoveContainer(ByVal container As Container)
            ' A group that does not belong to this toolbox is ignored.
            If Me.m_Containers.Contains(container) Then
                Me.m_Containers.Remove(container)

                ' Detached so that a removed group no longer checks its names against this
                ' toolbox.
                RemoveHandler container.ProgramaticNameChanging, AddressOf Me.OnContainerProgramaticNameChanging
                Me.OnObjectRemoved(New ProgramaticObjectEventArgs(container))
            End If
        End Sub


        Public Sub AddNewSnipet(ByVal container As Container, ByVal file As String)
            ' Does nothing when the group is not one of this toolbox's groups.
            If Me.m_Containers.Contains(container) Then

                'Get the snippet by file (we cannot use the same file twice)
                If Me.GetSnippetByFileName(file) IsNot Nothing Then
                    Throw New Exception("Snipet file already in use in the group '" & Me.GetSnippetByFileName(file).Parent.ProgramaticName & "'")
                End If

                Dim programaticName As String
                Dim snipet As Snippet

                'Try to get a valid snippet name from the file
                programaticName = Path.GetFileNameWithoutExtension(file)


                ' If the two-argument Snippet constructor throws ArgumentException, the catch
                ' below builds the snippet again with a generated identifier.
                Try
                    'create the Snippet object but let it get the name of the snippet file.
                    snipet = New Snippet(programaticName, file)

                    'if by getting the name from the file created an object with the same programatic name
                    'as an already existing object in the group, then don't use that name
                    'and get a valid snippet name
                    If Me.GetSnippetByName(snipet.ProgramaticName) IsNot Nothing Then
                        ' For example, if "Blink" is already used in any group, this returns
                        ' "Blink1", or "Blink2" if "Blink1" is taken too.
                        Dim validName As String = Me.GetValidSnippetName(programaticName)
                        ErrorManager.LogMessage("Snippet name " & validName & " was automatically assigned because its file extracted name " & _
                            snipet.ProgramaticName & " was already in use in the group " & Me.GetSnippetByName(snipet.ProgramaticName).Parent.ProgramaticName, _
                            ApplicationInformation.ApplicationName, MessageSeverity.Warning)
                        ' This assignment runs before the rename handler is attached and before
                        ' the snippet joins a group, so OnSnipetProgramaticNameChanging does not
                        ' see it.
                        snipet.ProgramaticName = validName
                    End If

                Catch ex As ArgumentException
                    'Unable to get a valid snippet name from file, so get a valid snippet name
                    snipet = New Snippet(programaticName, file, Me.GetValidSnippetName(programaticName))

                    ' Logged after construction so the warning can report the generated name.
                    ErrorManager.LogMessage("Snippet name '" & snipet.ProgramaticName & "' was automatically assigned because its file extracted name was not " & _
                                            "valid", ApplicationInformation.ApplicationName, MessageSeverity.Warning)
                End Try

                ' AddSnipet sets the snippet's Parent, which the duplicate-name and duplicate-file
                ' messages read later.
                container.AddSnipet(snipet)

                'Add event listener
                AddHandler snipet.ProgramaticNameChanging, AddressOf Me.OnSnipetProgramaticNameChanging
                ' Later renames and file changes of this snippet are checked against the whole
                ' toolbox through these handlers.
                AddHandler snipet.FileNameChanging, AddressOf Me.OnSnipetFileNameChanging

                Me.OnObjectAdded(New ProgramaticObjectEventArgs(snipet))
            End If
        End Sub


        Public Sub RemoveSnipet(ByVal container As Container, ByVal snippet As Snippet)
            ' Acts only when the group belongs to this toolbox and the snippet belongs to that
            ' group; otherwise nothing happens.
            If Me.m_Containers.Contains(container) AndAlso container.Snipets.Contains(snippet) Then
                container.Snipets.Remove(snippet)

                'remove event listener
                RemoveHandler snippet.ProgramaticNameChanging, AddressOf Me.OnSnipetProgramaticNameChanging
                RemoveHandler snippet.FileNameChanging, AddressOf Me.OnSnipetFileNameChanging

                Me.OnObjectRemoved(New ProgramaticObjectEventArgs(snippet))
            End If
        End Sub


        ''' <summary>
        ''' Linear scan of the groups that returns the first one with exactly that name, or Nothing.
        ''' </summary>
        Private Function GetContainerByName(ByVal containerName As String) As Container
            Dim c As Container
            For Each c In Me.m_Containers
                If c.ProgramaticName = containerName Then
                    Return c
                End If
            Next
            Return Nothing
        End Function


        ''' <summary>
        ''' Walks every group in order and returns the first snippet with that name, or Nothing.
        ''' </summary>
        Private Function GetSnippetByName(ByVal snippetName As String) As Snippet
            Dim c As Container
            Dim s As Snippet
            For Each c In Me.m_Containers
                For Each s In c.Snipets
                    If s.ProgramaticName = snippetName Then
                        Return s
                    End If
                Next
            Next
            Return Nothing
        End Function


        ''' <summary>
        ''' Walks every group in order and returns the first snippet whose File equals the given
        ''' text, or Nothing.
        ''' </summary>
        Private Function GetSnippetByFileName(ByVal snippetFileName As String) As Snippet
            Dim c As Container
            Dim s As Snippet
            For Each c In Me.m_Containers
                For Each s In c.Snipets
                    If s.File = snippetFileName Then
                        Return s
                    End If
                Next
            Next
            Return Nothing
        End Function


        Protected Overrides Sub ValidateValue(ByVal value As String)
            MyBase.ValidateValue(value)

            'check and raise error if invalid char in name
            Dim invalidCharPosition As Integer = value.IndexOfAny(IO.Path.GetInvalidFileNameChars)
            If invalidCharPosition >= 0 Then
                Throw New ArgumentException("Toolbox name should not contain character '" & value(invalidCharPosition) & "'")
            End If
        End Sub


        Private Function GetNextContainerName() As String
            'Find in the document the next valid group name.
            Dim i As Long
            ' i starts at 0, so the first group is "Group0". On a clash i goes up and Continue
            ' While rescans all groups from the start. With Group0 and Group1 present, the result
            ' is "Group2". Once i passes 1000, "Group9999" is returned.
            While i <= 1000
                For Each c As Container In m_Containers
                    If c.ProgramaticName = "Group" & i Then
                        i += 1
                        Continue While
                    End If
                Next

                Return "Group" & i
            End While

            Return "Group9999"
        End Function


        Private Function GetValidSnippetName(ByVal baseName As String) As String
            Dim result As String
            Dim counter As Long

            ' The name is cleaned first, so numbered suffixes are added to an already valid
            ' identifier.
            baseName = Me.GetValidIdentifierName(baseName)
            result = baseName

            ' counter starts at 0, so the first try is baseName itself, then baseName1, baseName2
            ' and so on. It stops at the first name no snippet in any group uses.
            While Me.GetSnippetByName(result) IsNot Nothing
                counter += 1
                result = baseName & counter
            End While

            Return result
        End Function


        ''' <summary>
        ''' Converts the baseName to be a valid identifier name.
        ''' </summary>
        ''' <param name="baseName">The base name.</param>
        ''' <returns>The identifier name with unwanted characters removed and keywords prepended with the _ prefix.</returns>
        Private Function GetValidIdentifierName(ByVal baseName As String) As String
            ' Removes every character other than ASCII letters, digits and underscore; for example
            ' "my-snip 2" becomes "mysnip2".
            baseName = Regex.Replace(baseName, "[^a-z0-9_]", String.Empty, RegexOptions.IgnoreCase)
            If Array.IndexOf(Utilities.KeyWords, baseName.ToLower) >= 0 Then
                baseName = "_" & baseName
            End If
            Return baseName
        End Function


        ''' <summary>
        ''' Placeholders are case-insensitive and allow spaces inside the braces, so "{
        ''' toolbox.filename }" and "{Toolbox.Name}" both become ProgramaticName. The replacements
        ''' run in order on the result of the previous one. A value that itself holds a later
        ''' placeholder is therefore expanded too; for example, a Company containing
        ''' "{Toolbox.Title}" ends up with the title.
        ''' </summary>
        Public Function ExpandVariables(ByVal stringToExpand As String) As String
            'Expand the variables in the string and return
            'the result

            ' {Toolbox.Filename} / {Toolbox.Name}
            stringToExpand = Regex.Replace(stringToExpand, "\{\s*Toolbox.(File)?name\s*\}", Me.ProgramaticName, RegexOptions.IgnoreCase)
            ' {Toolbox.Version}
            stringToExpand = Regex.Replace(stringToExpand, "\{\s*Toolbox.Version\s*\}", Me.Version & String.Empty, RegexOptions.IgnoreCase)
            ' {Toolbox.Company}
            stringToExpand = Regex.Replace(stringToExpand, "\{\s*Toolbox.Company\s*\}", Me.Company, RegexOptions.IgnoreCase)
            ' {Toolbox.Description}
            stringToExpand = Regex.Replace(stringToExpand, "\{\s*Toolbox.Description\s*\}", Me.Description, RegexOptions.IgnoreCase)
            ' {Toolbox.Copyright}
            stringToExpand = Regex.Replace(stringToExpand, "\{\s*Toolbox.Copyright\s*\}", Me.Copyright, RegexOptions.IgnoreCase)
            ' {Toolbox.TradeMark}
            stringToExpand = Regex.Replace(stringToExpand, "\{\s*Toolbox.TradeMark\s*\}", Me.TradeMark, RegexOptions.IgnoreCase)
            ' {Toolbox.Title}
            stringToExpand = Regex.Replace(stringToExpand, "\{\s*Toolbox.Title\s*\}", Me.Title, RegexOptions.IgnoreCase)
            ' {Toolbox.Namespace}
            stringToExpand = Regex.Replace(stringToExpand, "\{\s*Toolbox.Namespace\s*\}", Me.ComponentNamespace, RegexOptions.IgnoreCase)

            ' Text that matches none of the patterns passes through unchanged.
            Return stringToExpand
        End Function

#Region " Serialization methods "

        Public Sub Save()
            ' Writes to the current File, which must be set first, since m_File is not part of the
            ' saved data.
            Me.Save(Me.m_File)
        End Sub


        Private Sub Save(ByVal filename As String)
            Dim sf As New SoapFormatter()
            ' Simple assembly style records assembly names without version details, so saved
            ' projects can still load after the assembly version changes.
            sf.AssemblyFormat = Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
            ' FileMode.Create overwrites any existing file. The whole object graph, groups and
            ' snippets included, is written.
            Using stream As New FileStream(filename, FileMode.Create, FileAccess.Write)
                sf.Serialize(stream, Me)
            End Using
        End Sub


        Public Function HasChanged() As Boolean
            Dim originalContent As String = String.Empty
            Dim newContent As String = String.Empty

            ' A project with no file, such as a new one never saved, always counts as changed.
            If String.IsNullOrEmpty(m_File) Then Return True

            Try
                Using stream As New FileStream(m_File, FileMode.Open)
                    Using reader As New StreamReader(stream)
                        originalContent = reader.ReadToEnd
                    End Using
                End Using

                ' The current state goes through the same Save path into "<File>.tmp". That file
                ' stays on disk and is overwritten on the next call.
                Me.Save(m_File & ".tmp")
                Using stream As New FileStream(m_File & ".tmp", FileMode.Open)
                    Using reader As New StreamReader(stream)
                        newContent = reader.ReadToEnd
                    End Using
                End Using
            Catch ex As Exception
                ' Any failure while reading or serializing counts as changed.
                Return True
            End Try

            ' A plain text comparison of the saved SOAP document and the fresh one.
            Return originalContent <> newContent
        End Function

#End Region

    End Class

End Namespace
