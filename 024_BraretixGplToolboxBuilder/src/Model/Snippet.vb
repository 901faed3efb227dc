' Represents one toolbox block defined by a snippet source file, and produces everything the
' generated toolbox project needs for it. Its properties are edited through a property grid, where
' attributes supply names, categories and a file picker, and the setters validate the name,
' display name, icon size and file before storing them. During a build the IGenerator members are
' called: GenerateStructure turns the snippet file into a class file and saves the icon, and the
' other members add the matching project items, toolbox entry, resx entry and resource property
' text. All of these derive file and resource names from ProgramaticName, so they must agree with
' each other.
Imports System.Drawing.Design
Imports Braretix.Gpl.Model
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms.Design
Imports System.IO
Imports System.Xml
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Serialization

Namespace Model
    <Serializable> _
    Public Class Snippet
        Inherits ProgramaticObject
        Implements IGenerator


        ' Fields
        <NonSerialized()> Private m_Icon As Image
        ''' <summary>
        ''' These fields are marked NonSerialized; Icon, File, Parent, Visibility and
        ''' ExtraInformation are instead written and read by hand in GetObjectData and
        ''' SetObjectData, with the icon stored as bytes.
        ''' </summary>
        <NonSerialized()> Private m_File As String
        <NonSerialized()> Private m_Parent As Container
        ''' <summary>
        ''' Filled only by IGenerator_GenerateStructure from the parser's output and never
        ''' serialized, so it is Nothing before the first generation and reflects only the latest
        ''' one.
        ''' </summary>
        <NonSerialized()> Private m_References As List(Of String)
        <NonSerialized()> Private m_Visibility As SnippetVisibility
        <NonSerialized()> Private m_ExtraInformation As String

        ' Events
        Public Event FileNameChanging As FileNameChangingEventHandler

        ' Methods
        Protected Sub New()
            'do nothing
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub


        ''' <summary>
        ''' Description is set first, so an empty display name throws before the file is touched.
        ''' The name comes from the file: "C:\snips\My Block.txt" gives "MyBlock". The overridden
        ''' ValidateValue still applies, so a file such as "2 Blocks.txt", which gives "2Blocks",
        ''' throws.
        ''' </summary>
        Public Sub New(ByVal description As String, ByVal file As String)
            Me.Description = description

            Me.Icon = My.Resources.CustomBlock
            Me.ProgramaticName = Path.GetFileNameWithoutExtension(file).Replace(" ", "")
            Me.File = file
            ' The text is kept unexpanded here and is passed through the component's
            ' ExpandVariables only when the class is generated.
            ExtraInformation = "Toolbox: {Toolbox.Name} v{Toolbox.Version}"
        End Sub

        ''' <summary>
        ''' Same as the other constructor, but it uses the name as given instead of deriving it from
        ''' the file; ValidateValue still checks it.
        ''' </summary>
        Public Sub New(ByVal description As String, ByVal file As String, ByVal defaultName As String)
            Me.Description = description
            Me.Icon = My.Resources.CustomBlock
            Me.ProgramaticName = defaultName
            Me.File = file
            ExtraInformation = "Toolbox: {Toolbox.Name} v{Toolbox.Version}"
        End Sub

        Protected Overridable Sub OnFileNameChanging(ByVal e As SnippetFileNameCancelEventArgs)
            RaiseEvent FileNameChanging(Me, e)
        End Sub


        ''' <summary>
        ''' Parses the file only as a check: the parser is disposed and its result discarded, and
        ''' any exception from it propagates out of the File setter before the value is stored.
        ''' </summary>
        Private Sub ParseSnippetFile(ByVal file As String)
            Using sp As New SnippetParser(file)
                sp.Parse()
            End Using
        End Sub

        ''' <summary>
        ''' Rejects images wider or taller than 48 pixels: 48x48 and 32x16 pass, 64x32 fails. A
        ''' Nothing image throws when Size is read, so Icon cannot be cleared.
        ''' </summary>
        Private Sub ValidateImageSize(ByVal value As Image)
            If value.Size.Width > 48 OrElse value.Size.Height > 48 Then
                Throw New ArgumentException("Icon size should be 48x48 or less")
            End If
        End Sub

        ''' <summary>
        ''' Class file name shared by GenerateStructure, which writes it into outputPath, and
        ''' WriteProjectInfo, which lists it under the parent's folder: name "MyBlock" gives
        ''' "MyBlock.vb".
        ''' </summary>
        Private Function GetClassName() As String
            Return Me.ProgramaticName & ".vb"
        End Function

        Private Function ExpandVariables(ByVal stringToExpand As String, ByVal component As Component) As String
            Return component.ExpandVariables(stringToExpand)
        End Function

        ' Properties
        <DisplayName("Icon")> _
        <Description("The icon for the genrated block in your toolbox")> _
        <Category("Block")> _
        Public Property Icon() As Image
            Get
                Return Me.m_Icon
            End Get
            Set(ByVal value As Image)
                ' The size is checked before storing. PropertyChanged is then raised with Nothing
                ' event args and without comparing the old and new images, as the File and Parent
                ' setters also do.
                ValidateImageSize(value)
                Me.m_Icon = value
                OnPropertyChanged(Nothing)
            End Set
        End Property

        <DisplayName("File")> _
        <Description("The snipet source file  (required field)")> _
        <Category("General")> _
        <Editor(GetType(FileNameEditor), GetType(UITypeEditor))> _
        Public Property File() As String
            Get
                Return Me.m_File
            End Get
            Set(ByVal value As String)
                ' Order matters: the empty check, then a trial parse, then the FileNameChanging
                ' event, and only then the store, so a bad or vetoed file leaves m_File unchanged.
                ' Nothing and "" compare equal here, so clearing a file that was never set does
                ' nothing.
                If Me.m_File <> value Then
                    If value = "" Then
                        Throw New ArgumentException("File name cannot be empty")
                    End If
                    Me.ParseSnippetFile(value)
                    Dim e As New SnippetFileNameCancelEventArgs(Me.m_File, value)
                    Me.OnFileNameChanging(e)
                    ' Unlike ProgramaticName, a veto here is an error: a handler that sets Cancel
                    ' makes the setter throw.
                    If e.Cancel Then
                        Throw New ArgumentException("File is already in use by another snippet")
                    End If
                    Me.m_File = value
                    Me.OnPropertyChanged(Nothing)
                End If
            End Set
        End Property

        <Browsable(False)> _
        Public Property Parent() As Container
            Get
                Return Me.m_Parent
            End Get
            Set(ByVal value As Container)
                ' There is no change check, so every assignment, even of the same container,
                ' raises PropertyChanged.
                Me.m_Parent = value
                Me.OnPropertyChanged(Nothing)
            End Set
        End Property

        ''' <summary>
        ''' Overridden only to attach the property-grid attributes; the base setter still calls the
        ''' overridden ValidateValue below.
        ''' </summary>
        <DisplayName("Programmatic Name")> _
        <Description("The name used to identify the block inside your toolbox project  (required field)" & ControlChars.CrLf & "It should start with a letter and contains any combination of alphanumeric characters")> _
        <Category("General")> _
        Public Overrides Property ProgramaticName() As String
            Get
                Return MyBase.ProgramaticName
            End Get
            Set(ByVal value As String)
                MyBase.ProgramaticName = value
            End Set
        End Property

        <DisplayName("Display Name")> _
        <Description("The displayed name of the generated block in your toolbox  (required field)")> _
        <Category("Block")> _
        Public Overrides Property Description() As String
            Get
                Return MyBase.Description
            End Get
            Set(ByVal value As String)
                ' Unlike the base class, an empty or Nothing display name is rejected before the
                ' base comparison runs, so even the first assignment is checked.
                If String.IsNullOrEmpty(value) Then
                    Throw New ArgumentException("Snippet name cannot be empty")
                End If
                MyBase.Description = value
            End Set
        End Property

        Friend ReadOnly Property References() As List(Of String)
            Get
                Return Me.m_References
            End Get
        End Property

        <Description("Whether the content of the block could be seen by the user.")> _
        <Category("Block")> _
        Public Property Visibility() As SnippetVisibility
            Get
                Return m_Visibility
            End Get
            Set(ByVal value As SnippetVisibility)
                ' Unlike Icon, File and Parent, this setter raises no PropertyChanged.
                m_Visibility = value
            End Set
        End Property

        <Description("The extra information that is displayed in the block's footer.")> _
        <Category("Block")> _
        Public Property ExtraInformation() As String
            Get
                Return m_ExtraInformation
            End Get
            Set(ByVal value As String)
                ' No change notification is raised here either.
                m_ExtraInformation = value
            End Set
        End Property


        ' Nested Types
        Public Delegate Sub FileNameChangingEventHandler(ByVal sender As Object, ByVal e As SnippetFileNameCancelEventArgs)


        Protected Overrides Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' Writes the icon as bytes through the Image type converter, then the file path, parent
        ''' container, visibility and extra text under fixed keys that SetObjectData reads back. The
        ''' key names are the stored format, so renaming them breaks reading existing data.
        ''' </summary>
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            Dim oTypeConverter As TypeConverter
            oTypeConverter = TypeDescriptor.GetConverter(GetType(Image))
            info.AddValue("Icon", oTypeConverter.ConvertTo(Me.Icon, GetType(Byte())))
            info.AddValue("SourceFile", Me.m_File)
            info.AddValue("Group", Me.m_Parent)
            info.AddValue("Visibility", m_Visibility)
            info.AddValue("ExtraInformation", m_ExtraInformation)
        End Sub

        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            MyBase.SetObjectData(info)
            ' Rebuilds the icon from the saved bytes. GDI+ needs the source stream to stay open
            ' for an image loaded from it, so the loaded image is copied into a new Bitmap, and
            ' both the stream and the temporary image are then disposed.
            Dim iconBytes As Byte() = DirectCast(info.GetValue("Icon", GetType(Byte())), Byte())

            Using imageStream As New MemoryStream(iconBytes)
                Using streamImage As Image = Bitmap.FromStream(imageStream)
                    Me.m_Icon = New Bitmap(streamImage)
                End Using
            End Using

            ' Values go straight into the fields and bypass the setters, so no validation, parsing
            ' or events run on load.
            Me.m_File = info.GetString("SourceFile")
            Me.m_Parent = DirectCast(info.GetValue("Group", GetType(Container)), Container)
            SerializationTools.TryGetElementInSerializationInfo(info, "Visibility", m_Visibility)
            SerializationTools.TryGetElementInSerializationInfo(info, "ExtraInformation", m_ExtraInformation)
        End Sub

        ''' <summary>
        ''' The base check runs first, so Nothing or "" fails with the empty-name message before the
        ''' regex sees it. The pattern needs a letter or underscore followed by letters, digits or
        ''' underscores: "Block_1" and "_tmp" pass, "1Block" and "My-Block" fail. The name is then
        ''' lowercased and looked up in Utilities.KeyWords, so "Class" is rejected if the list holds
        ''' "class".
        ''' </summary>
        Protected Overrides Sub ValidateValue(ByVal value As String)
            MyBase.ValidateValue(value)
            If Not Regex.Match(value, "^[a-z_]([a-z0-9_]*)$", RegexOptions.IgnoreCase).Success Then
                Throw New ArgumentException("Snippet name should start with a letter and contains any combination of alphanumeric characters.")
            End If

            If Array.IndexOf(Utilities.KeyWords, value.ToLower()) >= 0 Then
                Throw New ArgumentException("Snippet name is a reserved word.")
            End If
        End Sub

        ''' <summary>
        ''' Called for each snippet during a build. It resets References, has SnippetParser write a
        ''' class file named after ProgramaticName into outputPath, copies the parser's references,
        ''' and then saves the icon next to outputPath.
        ''' </summary>
        Private Sub IGenerator_GenerateStructure(ByVal builder As Builder, ByVal outputPath As String) Implements IGenerator.GenerateStructure
            Me.m_References = New List(Of String)()

            Using sp As New SnippetParser(Me.File)
                sp.ClassFilename = Path.Combine(outputPath, GetClassName())
                sp.ClassName = Me.ProgramaticName
                sp.ClassNamespace = builder.Component.ComponentNamespace
                ' The parser's ProgrammaticName receives the display name (Description), while
                ' ClassName gets the identifier.
                sp.ProgrammaticName = Me.Description
                ' Must match the resx data name written by IGenerator_UpdateResXFile and the
                ' property emitted by IGenerator_GetResourceDesigner.
                sp.ImageResourceName = "My.Resources." & Me.ProgramaticName
                sp.Color = Color.Empty
                sp.Category = CType(BlockCategory.User, BlockCategory)
                sp.Visibility = Me.Visibility
                sp.ExtraInformation = ExpandVariables(ExtraInformation, builder.Component)

                sp.GenerateClass()

                For Each reference As String In sp.References
                    Me.m_References.Add(reference)
                Next
            End Using

            ' copy resource
            Dim destination As String = Path.Combine(Directory.GetParent(outputPath).FullName, "Resources")
            ' The Resources folder is a sibling of outputPath: for outputPath "C:\build\Blocks"
            ' the icon goes to "C:\build\Resources\MyBlock.img". The folder is not created here.
            ' WriteProjectInfo and UpdateResXFile refer to the same relative name.
            Me.Icon.Save(Path.Combine(destination, Me.ProgramaticName & ".img"))
        End Sub

        ''' <summary>
        ''' Adds a Compile item for the class file and an EmbeddedResource item for the icon under
        ''' the given project node. Elements are created in the root element's namespace so they
        ''' match the project file instead of getting an empty xmlns. Parent must be set, because
        ''' the Compile path starts with its ProgramaticName: parent "Blocks" and name "MyBlock"
        ''' give "Blocks\MyBlock.vb".
        ''' </summary>
        Private Sub IGenerator_WriteProjectInfo(ByVal node As XmlNode) Implements IGenerator.WriteProjectInfo
            Dim document As XmlDocument = node.OwnerDocument

            Dim compileNode As XmlElement = document.CreateElement("Compile", document.DocumentElement.NamespaceURI)
            Dim includeAttribute As XmlAttribute = document.CreateAttribute("Include")
            includeAttribute.Value = Path.Combine(Me.Parent.ProgramaticName, GetClassName())
            compileNode.Attributes.Append(includeAttribute)
            node.AppendChild(compileNode)

            ' Resources
            compileNode = document.CreateElement("EmbeddedResource", document.DocumentElement.NamespaceURI)
            includeAttribute = document.CreateAttribute("Include")
            ' For name "MyBlock" this gives ".\Resources\MyBlock.img", the file saved by
            ' IGenerator_GenerateStructure.
            includeAttribute.Value = Path.Combine(".\Resources", Me.ProgramaticName & ".img")
            compileNode.Attributes.Append(includeAttribute)
            node.AppendChild(compileNode)
        End Sub

        ''' <summary>
        ''' Emits one Tool element whose type is the assembly-qualified class name: namespace
        ''' "MyToolbox", name "MyBlock" and assembly "MyToolbox" give type="MyToolbox.MyBlock,
        ''' MyToolbox".
        ''' </summary>
        Private Sub IGenerator_WriteToolBox(ByVal componentNameSpace As String, ByVal componentAssemblyName As String, ByVal toolBox As XmlWriter) Implements IGenerator.WriteToolBox
            toolBox.WriteStartElement("Tool")
            toolBox.WriteAttributeString("type", componentNameSpace & "." & Me.ProgramaticName & ", " & componentAssemblyName)
            toolBox.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Appends a resx data entry that points to the saved icon file instead of embedding it.
        ''' The relative path "..\Resources\" resolves from the resx file's folder, and the data
        ''' name is the key the generated resource property looks up.
        ''' </summary>
        Private Sub IGenerator_UpdateResXFile(ByVal node As XmlNode) Implements IGenerator.UpdateResXFile
            'resx files modification
            Dim document As XmlDocument = node.OwnerDocument
            Dim dataNode As XmlElement = document.CreateElement("data")
            Dim nameAttributeData As XmlAttribute = document.CreateAttribute("name")
            nameAttributeData.InnerText = Me.ProgramaticName
            dataNode.Attributes.Append(nameAttributeData)
            Dim typeAttributeData As XmlAttribute = document.CreateAttribute("type")
            typeAttributeData.InnerText = "System.Resources.ResXFileRef, System.Windows.Forms"
            dataNode.Attributes.Append(typeAttributeData)
            Dim valueNode As XmlElement = document.CreateElement("value")
            valueNode.InnerText = "..\Resources\" & Me.ProgramaticName & ".img;System.Drawing.Bitmap, System.Drawing, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"
            dataNode.AppendChild(valueNode)
            node.AppendChild(dataNode)
        End Sub

        ''' <summary>
        ''' Returns VB source for a Friend ReadOnly Bitmap property named after ProgramaticName, to
        ''' be inserted into the resources designer. The text uses ResourceManager and
        ''' resourceCulture, so it only compiles where those are in scope.
        ''' </summary>
        Private Function IGenerator_GetResourceDesigner() As String Implements IGenerator.GetResourceDesigner
            Return ControlChars.CrLf & _
            "Friend ReadOnly Property " & Me.ProgramaticName & "() As System.Drawing.Bitmap" & ControlChars.CrLf & _
            "   Get" & ControlChars.CrLf & _
            "       Dim obj As Object = ResourceManager.GetObject(""" & Me.ProgramaticName & """, resourceCulture)" & ControlChars.CrLf & _
            "       Return CType(obj, System.Drawing.Bitmap)" & ControlChars.CrLf & _
            "   End Get" & ControlChars.CrLf & _
            "End Property" & ControlChars.CrLf
        End Function

    End Class
End Namespace
