Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Text.RegularExpressions

Imports Braretix.Gpl.Layout.[Default].Documents.LayoutTree
Imports Braretix.Gpl.Layout.[Default].Documents.Serialization
Imports Braretix.Gpl.Layout.[Default].Documents.Synchronization
Imports Braretix.Gpl.Layout.[Default].Expressions
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Commands
Imports Braretix.Gpl.Model.Configuration.Bindings
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Shared.Bindings
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Collections.Trees.Extensions
Imports Braretix.Shared.Encryption
Imports Braretix.Shared.Expressions
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Queries
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Serialization.Xml
Imports Braretix.Shared.Tools

Namespace Documents

    ''' <summary>
    ''' Layout sheet document. It owns its tree, expression engine and synchronization schemes, and
    ''' keeps an undo/redo history that is never serialized. It saves its tree, schemes and images
    ''' under separate archive paths named after the layout.
    ''' </summary>
    <Serializable()> _
    Public Class DefaultLayoutDocument

        Inherits SerializableObject

        Implements IDocument, INotifyPropertyChanged

#Region "Construction"

        ''' <summary>
        ''' Layouts pages' minimum pixel width.
        ''' </summary>
        Public Const MinimumPagePixelWidth As Integer = 200
        ''' <summary>
        ''' Layouts pages' minimum pixel height.
        ''' </summary>
        Public Const MinimumPagePixelHeight As Integer = 200

        ''' <summary>
        ''' Layouts pages' maximum pixel width.
        ''' </summary>
        Public Const MaximumPagePixelWidth As Integer = 10000
        ''' <summary>
        ''' Layouts pages' maximum pixel height.
        ''' </summary>
        Public Const MaximumPagePixelHeight As Integer = 10000

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Public Sub New()
            ' Layouts created without a name get this fixed default.
            MyClass.New("Configuration Assistant Sheet")
        End Sub

        ''' <summary>
        ''' Creates a new layout instance.
        ''' </summary>
        ''' <param name="name">The layout's name.</param>
        Public Sub New(ByVal name As String)
            MyBase.New()

            m_Name = name

            m_UndoStack = New Stack(Of Command)
            m_RedoStack = New Stack(Of Command)

            m_SynchronizationSchemeManager = New DefaultLayoutSynchronizationSchemeManager(Me)
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        ''' <param name="info">The serialization information to rebuild this instance.</param>
        ''' <param name="context">The streaming context to take into account.</param>        
        Protected Sub New(ByVal info As SerializationInfo,
                          ByVal context As StreamingContext)
            MyBase.New(info, context)

            ' The stacks and the scheme manager are NonSerialized, so this constructor must create
            ' them just as the regular one does. The undo history is never restored from a save.
            m_UndoStack = New Stack(Of Command)
            m_RedoStack = New Stack(Of Command)

            m_SynchronizationSchemeManager = New DefaultLayoutSynchronizationSchemeManager(Me)

            ' Attaching to the project waits for this callback, so it happens once the whole
            ' object graph is rebuilt. Outside a DeserializationStreamingContext no callback is
            ' registered, and deserialization does not call AttachToProject.
            If (TypeOf context.Context Is DeserializationStreamingContext) Then
                Dim deserializationContext As DeserializationStreamingContext = DirectCast(context.Context, DeserializationStreamingContext)
                deserializationContext.RegisterDeserializationProcessCompletedCallback(AddressOf Me.OnDeserializationProcessCompleted)
            End If


        End Sub

        ''' <summary>
        ''' Does the actual serialization.
        ''' </summary>
        ''' <param name="info">Holder for the data.</param>
        ''' <param name="context">Describes the source and the destination of a serialized, transmitted stream and allows objects to define a serialization context.</param>
        <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.SerializationFormatter)> _
        Protected Overrides Sub GetObjectData(ByVal info As SerializationInfo,
                                              ByVal context As StreamingContext)
            MyBase.GetObjectData(info, context)

            ' Archive paths are built from m_Name, so renaming the layout changes where its files
            ' go on the next save. A backslash in the name adds folder levels.
            info.AddValue("XmlData", _
                          New OuterableObject("Documents\Layouts\Default\" + m_Name + "\" + m_Name + ".xml", ObjectXmlHelper.WriteToXml(LayoutTree)))

            info.AddValue("SynchronizationSchemesData", _
                          New OuterableObject("Documents\Layouts\Default\" + m_Name + "\SynchronizationSchemes.xml", ObjectXmlHelper.WriteToXml(SynchronizationSchemeManager.SchemeContainer)))

            ' Saves image files using the same ID. This implies that the ID must be unique at a given time:
            ' you can't saves two images (title, id1, image 1) and (title, id1, image 2).
            Dim files As Dictionary(Of String, Byte()) = LayoutTree.GetFiles()

            ' Entries are numbered by i, which only advances for non-null data, so written indices
            ' run from 0 without gaps.
            info.AddValue("FileCount", files.Values.Where(Function(v) v IsNot Nothing).Count())

            Dim i As Integer = 0

            For Each Path As KeyValuePair(Of String, Byte()) In files
                If Path.Value IsNot Nothing Then
                    info.AddValue("FileData" & i, New OuterableObject("Documents\Layouts\Default\" + m_Name + "\Images\" + Path.Key, Path.Value))
                    info.AddValue("FileName" & i, Path.Key)
                    i = i + 1
                End If
            Next

            info.AddValue("OpenAtStartup", m_OpenAtStartup)

            ' The password is stored encrypted under its own key. A null or empty value means the
            ' layout is not protected (see PasswordProtected).
            Dim encryptedPassword As String = SimpleEncryptionManager.SimpleEncrypt(m_Password)
            info.AddValue("Password", encryptedPassword)
        End Sub

        ''' <summary>
        ''' Does the actual deserialization.
        ''' </summary>
        Protected Overrides Sub SetObjectData(ByVal info As SerializationInfo)
            MyBase.SetObjectData(info)

            ObjectXmlHelper.ReadFromXml(LayoutTree, CStr(info.GetValue("XmlData", GetType(String))))

            Dim synchroSchemes As String = String.Empty
            ' This entry is optional on load. When it is absent, the container keeps the state of
            ' the manager created in the constructor.
            If SerializationTools.TryGetElementInSerializationInfo(info, "SynchronizationSchemesData", synchroSchemes) Then
                ObjectXmlHelper.ReadFromXml(SynchronizationSchemeManager.SchemeContainer, synchroSchemes)
            End If

            Dim fileCount As Integer

            'Reloading images, based on their title and Id.
            If SerializationTools.TryGetElementInSerializationInfo(info, "FileCount", fileCount) Then
                Dim files As New Dictionary(Of String, Byte())

                For i As Integer = 0 To fileCount - 1
                    Dim data As Byte() = Nothing
                    Dim fileName As String = String.Empty

                    SerializationTools.TryGetElementInSerializationInfo(info, "FileData" & i, data)
                    SerializationTools.TryGetElementInSerializationInfo(info, "FileName" & i, fileName)

                    ' A repeated file name keeps the data read last.
                    files(fileName) = data
                Next

                LayoutTree.SetFiles(files)
            End If

            ' OpenAtStartup is False when the key is absent.
            SerializationTools.TryGetElementInSerializationInfo(info, "OpenAtStartup", m_OpenAtStartup, False)

            Dim encryptedPassword As String = Nothing
            SerializationTools.TryGetElementInSerializationInfo(info, "Password", encryptedPassword)
            m_Password = SimpleEncryptionManager.SimpleDecrypt(encryptedPassword)
        End Sub

        ''' <summary>
        ''' Called by the serialization instance when serialization is over.
        ''' Only useful <see cref="OnDeserialize"/> is overriden.
        ''' This behavior is needed because the <see cref="Me.LayoutTree"/> local variable can't be deserialized properly otherwise.
        ''' </summary>
        ''' <param name="context">The context being hydrated; it's also the deserialization context (isn't it a bit redundant?).</param>
        Private Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            AttachToProject()
        End Sub

#End Region

#Region "IDocument Implementation"

        Public Event ProjectChanged As IDocument.ProjectChangedEventHandler Implements IDocument.ProjectChanged

        ''' <summary>
        ''' Notifies the end user some of the commands have been added, removed, etc..
        ''' </summary>
        Public Event CommandsChanged(sender As Object, e As EventArgs)

        ''' <summary>
        ''' Notified when an <see cref="PropertyChangedEventArgs.PropertyName">property</see> has been
        ''' <see cref="PropertyChangedEventArgs.ActualValue">modified</see> on
        ''' <see cref="PropertyChangedEventArgs.Subject">any subject</see>.
        ''' </summary>
        Public Event PropertyChanged As INotifyPropertyChanged.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' <para>Arises every time a command has been signed up or undone.</para>
        ''' </summary>
        Protected Overridable Sub OnCommandsChanged(ByVal e As EventArgs)
            RaiseEvent CommandsChanged(Me, e)
        End Sub

        ''' <summary>
        ''' <para>Arises when the project reference changes.</para>
        ''' </summary>
        ''' <param name="e">Event's arguments.</param>
        Protected Overridable Sub OnProjectChanged(ByVal e As EventArgs)
            RaiseEvent ProjectChanged(Me, e)
        End Sub

        ''' <summary>
        ''' Arises when a property has been modified on any instance.
        ''' </summary>
        ''' <param name="e">Event's arguments.</param>
        Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
            ' Every property change also marks the project as changed. While the document is
            ' detached, only this document's listeners are notified.
            If Project IsNot Nothing Then
                Project.NotifyProjectChanged()
            End If
        End Sub

#End Region

#Region "Properties"

        '''<summary>Variable for property <see cref="Name" />.</summary>
        <Global.Braretix.Shared.Serialization.XmlElementName("Name")> _
        Private m_Name As String

        ''' <summary>
        ''' <para>Gets or sets the layout's name.</para>
        ''' </summary>
        Public Overloads Property Name() As String Implements IDocument.Name
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                ' The comparison uses the untrimmed value. A value that differs only by
                ' surrounding spaces still passes, is stored trimmed, and raises the event even if
                ' the stored name is unchanged. A null value throws at Trim unless the current
                ' name is also null.
                If m_Name = value Then
                    Exit Property
                End If

                Dim current As String = m_Name
                m_Name = value.Trim()
                OnPropertyChanged(New PropertyChangedEventArgs(Me, NameOf(Name), current, m_Name))
            End Set
        End Property

        ''' <summary>Variable for property <see cref="UndoStack" />.</summary>
        <NonSerialized()> _
        Private m_UndoStack As Stack(Of Command)

        ''' <summary>Variable for property <see cref="RedoStack" />.</summary>
        <NonSerialized()> _
        Private m_RedoStack As Stack(Of Command)

        ''' <summary>Variable for property <see cref="Project" />.</summary>
        <Global.Braretix.Shared.Serialization.XmlElementName("Prj")> _
        Private m_Project As Project

        ''' <summary>
        ''' <para>Gets the project to which this diagram belongs.</para>
        ''' </summary>
        Public ReadOnly Property Project() As Project Implements IDocument.Project
            Get
                Return m_Project
            End Get
        End Property

        ''' <summary>
        ''' <para>Indicates whether this layout document must be opened at startup of the user interface or not.</para>
        ''' </summary>
        Public Property OpenAtStartup As Boolean
            Get
                Return m_OpenAtStartup
            End Get
            Set(ByVal value As Boolean)
                If m_OpenAtStartup = value Then
                    Exit Property
                End If

                Dim current As Boolean = m_OpenAtStartup
                m_OpenAtStartup = value
                OnPropertyChanged(New PropertyChangedEventArgs(Me, NameOf(OpenAtStartup), current, m_OpenAtStartup))
            End Set
        End Property

        ''' <summary>
        ''' These are created by field initializers, so every constructor starts with a new empty
        ''' tree and engine.
        ''' </summary>
        <NonSerialized()> _
        Private m_LayoutTree As DefaultLayoutTree = New DefaultLayoutTree()

        <NonSerialized()> _
        Private m_ExpressionEngine As JavaScriptExpressionEngine = New JavaScriptExpressionEngine()

        ''' <summary>Variable for property <see cref="LayoutExpressionsHandler" />.</summary>
        <NonSerialized()> _
        Private m_LayoutExpressionsHandler As DefaultLayoutTreeExpressionsHandler

        ''' <summary>
        ''' These fields are NonSerialized because GetObjectData writes them explicitly under their
        ''' own keys.
        ''' </summary>
        <NonSerialized()> _
        Private m_OpenAtStartup As Boolean = False

        <NonSerialized()> _
        Private m_Password As String

        <NonSerialized()> _
        Private m_SynchronizationSchemeManager As DefaultLayoutSynchronizationSchemeManager

        ''' <summary>
        ''' Gets or sets the password to open the layout.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public Property Password As String
            Get
                Return m_Password
            End Get
            Set(value As String)
                If m_Password = value Then
                    Exit Property
                End If

                Dim current As String = m_Password
                m_Password = value
                OnPropertyChanged(New PropertyChangedEventArgs(Me, NameOf(Password), current, m_Password))
            End Set
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the file is password protected.
        ''' </summary>
        Public ReadOnly Property PasswordProtected As Boolean
            Get
                Return Not String.IsNullOrEmpty(m_Password)
            End Get
        End Property

        ''' <summary>
        ''' <para>Layout's tree (with its nodes).</para>
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public ReadOnly Property LayoutTree() As DefaultLayoutTree
            Get
                Return m_LayoutTree
            End Get
        End Property

        ''' <summary>
        ''' <para>Gets the engine administrating the expressions.</para>
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ExpressionEngine() As IExpressionEngine
            Get
                Return m_ExpressionEngine
            End Get
        End Property


        <ComponentModel.Browsable(False)>
        Public ReadOnly Property LayoutExpressionsHandler() As DefaultLayoutTreeExpressionsHandler
            Get
                Return m_LayoutExpressionsHandler
            End Get
        End Property

        ''' <summary>
        ''' Gets the synchronization scheme manager for this layout.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property SynchronizationSchemeManager() As DefaultLayoutSynchronizationSchemeManager
            Get
                Return m_SynchronizationSchemeManager
            End Get
        End Property

#End Region

#Region "Undo //  Redo"

        Public Sub AddCommand(command As Command)
            ' Project is dereferenced without a check, so a project must be attached. Adding a
            ' command discards the redo history.
            Project.NotifyProjectChanged()
            ' Cancels all the "commands to be redone" whenever a new command is added.
            m_RedoStack.Clear()
            ' Adds the command to the undo stack.
            m_UndoStack.Push(command)

            ' Trimming after the push means the limit includes the new command, and the oldest
            ' entries are the ones dropped.
            TrimUndoStack(GeneralSettings.NumberOfUndoLevels)

            OnCommandsChanged(EventArgs.Empty)
        End Sub

        Public Sub UndoLastCommand()
            ' On an empty stack nothing happens and no event is raised.
            If m_UndoStack.Count > 0 Then
                Project.NotifyProjectChanged()
                ' Gets the last command which has been executed.
                Dim lastCommand As Command = m_UndoStack.Pop()
                ' Undoes it.
                lastCommand.Undo()
                ' Pushes it onto the "commands to be redone".
                m_RedoStack.Push(lastCommand)

                OnCommandsChanged(EventArgs.Empty)
            End If
        End Sub

        Public Sub RedoNextCommand()
            If m_RedoStack.Count > 0 Then
                Project.NotifyProjectChanged()
                ' Takes back the next command to be redone.
                Dim nextCommand As Command = m_RedoStack.Pop()
                ' Redoes it.
                nextCommand.Redo()
                ' Pushes it onto the undo stack.
                m_UndoStack.Push(nextCommand)

                OnCommandsChanged(EventArgs.Empty)
            End If
        End Sub

        Public Sub ClearUndoRedo()
            m_UndoStack.Clear()
            m_RedoStack.Clear()

            OnCommandsChanged(EventArgs.Empty)
        End Sub

        Public Function CanUndo(inDebugMode As Boolean) As Boolean
            If m_UndoStack.Count = 0 Then
                Return False
            Else
                ' In debug mode only the top command's CanExecuteWhileDebugging decides; deeper
                ' commands are not examined.
                Return Not inDebugMode OrElse m_UndoStack.Peek().CanExecuteWhileDebugging
            End If
        End Function

        Public Function CanRedo(inDebugMode As Boolean) As Boolean
            If m_RedoStack.Count = 0 Then
                Return False
            Else
                Return Not inDebugMode OrElse m_RedoStack.Peek().CanExecuteWhileDebugging
            End If
        End Function

        Public Sub TrimUndoStack(ByVal maximumSize As Integer)
            If m_UndoStack.Count > maximumSize Then
                Dim allowedCommands As Command() = New Command(maximumSize - 1) {}
                Dim commandArray As Command() = m_UndoStack.ToArray()

                Array.Reverse(commandArray)

                ' Keeps the newest maximumSize commands. ToArray lists the top (newest) first, so
                ' after the reverse the array runs oldest to newest and copying from Count -
                ' maximumSize takes the tail. With 5 commands and a limit of 3, the array is
                ' c1..c5 and c3, c4, c5 are kept.
                Array.Copy(commandArray, m_UndoStack.Count - maximumSize, allowedCommands, 0, maximumSize)

                ' The Stack constructor pushes in enumeration order, so the newest command, which
                ' is last in the array, ends up on top again. Without the reverse the history
                ' would be inverted. A limit of 0 leaves an empty stack.
                m_UndoStack = New Stack(Of Command)(allowedCommands)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Updates the backward link to the project.
        ''' </summary>
        ''' <param name="prj">The new project to link to.</param>
        Private Sub SetProject(prj As Project) Implements IDocument.SetProject
            ' Detaching first removes the handlers on the previous project and disposes the old
            ' expressions handler before subscribing to the new project, so events are not handled
            ' twice. Passing Nothing only detaches.
            DetachFromProject()

            m_Project = prj

            AttachToProject()

            OnProjectChanged(EventArgs.Empty)
        End Sub

        Private Sub DetachFromProject()
            ' The expressions handler is released whether or not a project is set.
            If m_LayoutExpressionsHandler IsNot Nothing Then
                m_LayoutExpressionsHandler.Dispose()
                m_LayoutExpressionsHandler = Nothing
            End If

            If m_Project Is Nothing Then
                Exit Sub
            End If

            RemoveHandler m_Project.VariableManager.VariableFullNameChanged, AddressOf OnVariableFullNameChanged
            RemoveHandler m_Project.DevicePlatformChanged, AddressOf OnProjectPlatFormChanged

            m_Project = Nothing
        End Sub

        Private Sub AttachToProject()
            If m_Project Is Nothing Then
                Exit Sub
            End If

            AddHandler m_Project.VariableManager.VariableFullNameChanged, AddressOf OnVariableFullNameChanged
            AddHandler m_Project.DevicePlatformChanged, AddressOf OnProjectPlatFormChanged

            ' Without a platform the event handlers stay attached, and the expressions handler is
            ' created later by OnProjectPlatFormChanged.
            If m_Project.DevicePlatform Is Nothing Then
                Exit Sub
            End If

            m_LayoutExpressionsHandler = New DefaultLayoutTreeExpressionsHandler(ExpressionEngine, LayoutTree, m_Project, m_Project.DevicePlatform.SynchronizingObject)
        End Sub


        ''' <summary>
        ''' Exports the XML and images content of the layout in the provided layout stream.
        ''' </summary>
        ''' <param name="outputStream">The output stream for the content to export.</param>
        ''' <remarks>
        ''' Scripting variables exported associated to the layout are the one discovered from the expression in the layout.
        ''' If a variable exist in the layout but unreferenced in the layout represented as expressions its value won't be exported.
        ''' </remarks>
        Public Sub ExportLayout(ByVal outputStream As IO.Stream)
            Dim streamsToZip As List(Of IZipEntry) = New List(Of IZipEntry)()

            Try
                streamsToZip.Add(New ZipEntry("Documents\Layouts\Default\" + Name + "\Layout.xml", New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(ObjectXmlHelper.WriteToXml(LayoutTree)))))
                ' Adds the ImageData into a new XMLOutputStream
                Dim files As Dictionary(Of String, Byte()) = LayoutTree.GetFiles()
                For Each Path As KeyValuePair(Of String, Byte()) In files
                    If Path.Value IsNot Nothing Then
                        streamsToZip.Add(New ZipEntry("Documents\Layouts\Default\" + Name + "\Images\" + Path.Key, New IO.MemoryStream(Path.Value)))
                    End If
                Next

                Dim variables As IList(Of Variable) = RetrieveVariables()

                ' Variables.xml is written only when at least one referenced variable exists. On
                ' import its absence adds no variables.
                If variables.Count > 0 Then
                    Dim variableInfoHolder As DefaultLayoutVariableInfoHolder = New DefaultLayoutVariableInfoHolder()

                    For Each v As Variable In variables
                        ' Stores the variable+bindings details.
                        variableInfoHolder.AddVariableInfo(v, GetBindingStrings(v))
                    Next

                    Dim variablesDestinationStream As New IO.MemoryStream()
                    ' The entry is registered before serializing, so the Finally block disposes
                    ' this stream even if Serialize throws.
                    streamsToZip.Add(New ZipEntry("Documents\Layouts\Default\" + Name + "\Variables.xml", variablesDestinationStream))

                    Dim formatter As XmlFormatter = New XmlFormatter()
                    formatter.Serialize(variablesDestinationStream, variableInfoHolder)
                End If

                streamsToZip.Add(New ZipEntry("Documents\Layouts\Default\" + Name + "\SynchronizationSchemes.xml",
                                         New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(ObjectXmlHelper.WriteToXml(SynchronizationSchemeManager.SchemeContainer)))))
                ' Zips all the streams
                ZipCompressionTools.CompressStreams(streamsToZip, outputStream)
            Finally
                ' All entry streams are disposed after compression or on failure, so
                ' CompressStreams must have consumed them before this point.
                streamsToZip.ForEach(Sub(z) z.Stream.Dispose())
            End Try

        End Sub

        ''' <summary>
        ''' Imports a layout, given an input stream. If it fails, it ensures to restore the previous state of this document.
        ''' </summary>
        ''' <param name="inputStream">The stream to import.</param>
        Public Sub ImportLayout(ByVal inputStream As IO.Stream)
            Dim streams As List(Of IZipEntry) = ZipCompressionTools.DecompressStreams(inputStream)
            Dim files As Dictionary(Of String, Byte()) = New Dictionary(Of String, Byte())
            Dim deserializationContext As DeserializationStreamingContext = New DeserializationStreamingContext()

            Try
                Dim formatter As XmlFormatter = New XmlFormatter()
                formatter.Context = New StreamingContext(StreamingContextStates.Other, deserializationContext)
                Dim schemeFound As Boolean = False

                For Each entry As IZipEntry In streams

                    ' Entries are matched by name suffix only, whatever folder prefix they carry.
                    ' This pattern is case-sensitive, while the image pattern ignores case.
                    If Regex.IsMatch(entry.Name, "\\Layout.xml$") Then
                        Dim xmlData As Byte() = ZipCompressionTools.ReadStreamContent(entry.Stream)
                        ObjectXmlHelper.ReadFromXml(LayoutTree, System.Text.Encoding.UTF8.GetString(xmlData))
                    End If

                    Dim imageMatch As Match = Regex.Match(entry.Name, "\\Images\\(?<FileName>[^\\]+$)", RegexOptions.IgnoreCase)

                    If imageMatch.Success Then
                        Dim fileName As String = imageMatch.Groups("FileName").Value
                        Dim imageData As Byte() = ZipCompressionTools.ReadStreamContent(entry.Stream)

                        ' A repeated image name keeps the data of the later entry.
                        files(fileName) = imageData
                    End If

                    If Regex.IsMatch(entry.Name, "\\Variables.xml$") Then
                        Dim variableInfoHolder As DefaultLayoutVariableInfoHolder = CType(formatter.Deserialize(entry.Stream), DefaultLayoutVariableInfoHolder)

                        For Each variableInfo As DefaultLayoutVariableInfo In variableInfoHolder.VariableInfos
                            ' A variable already present under the same full name is left
                            ' unchanged. Bindings are restored only for variables this import
                            ' actually inserted. Project is dereferenced here without a check.
                            If Project.VariableManager.GetVariable(variableInfo.FullName) Is Nothing AndAlso _
                                InsertVariable(Project.VariableManager, variableInfo) Then
                                RestoreBindings(variableInfo.Bindings)
                            End If
                        Next
                    End If

                    If Regex.IsMatch(entry.Name, "\\SynchronizationSchemes.xml$") Then
                        schemeFound = True
                        Dim xmlData As Byte() = ZipCompressionTools.ReadStreamContent(entry.Stream)
                        ObjectXmlHelper.ReadFromXml(SynchronizationSchemeManager.SchemeContainer, System.Text.Encoding.UTF8.GetString(xmlData))
                    End If
                Next

                ' Images are collected over all entries and applied once after the loop. The image
                ' set therefore becomes exactly what the archive holds, whatever the entry order.
                LayoutTree.SetFiles(files)

                ' When the archive has no SynchronizationSchemes.xml, the current schemes are
                ' cleared rather than kept from the layout being replaced.
                If Not schemeFound Then
                    SynchronizationSchemeManager.SchemeContainer.Schemes.Value.Clear()
                End If

                If Project IsNot Nothing Then
                    Project.NotifyProjectChanged()
                End If
            Finally
                ' This runs even when reading fails, so callbacks registered by objects
                ' deserialized through the formatter still fire. The streams are disposed only
                ' afterwards.
                deserializationContext.NotifyDeserializationProcessCompleted()
                streams.ForEach(Sub(z) z.Stream.Dispose())
            End Try
        End Sub

        ''' <summary>
        ''' Notified when the project platforms has been set.
        ''' </summary>
        ''' <param name="sender">The sender of the event.</param>
        ''' <param name="e">The details of the event.</param>
        Private Sub OnProjectPlatFormChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' A handler is created only when none exists, so a handler built for an earlier
            ' platform is kept. m_Project is dereferenced here, which relies on DetachFromProject
            ' removing this handler before the project is cleared.
            If m_LayoutExpressionsHandler IsNot Nothing OrElse m_Project.DevicePlatform Is Nothing Then
                Exit Sub
            End If

            m_LayoutExpressionsHandler = New DefaultLayoutTreeExpressionsHandler(ExpressionEngine, LayoutTree, m_Project, m_Project.DevicePlatform.SynchronizingObject)
        End Sub


        Private Sub OnVariableFullNameChanged(ByVal sender As Object, ByVal e As VariableFullNameChangedEventArgs)
            LayoutTree.TraverseNodes(Sub(node As GenericLayoutNode)
                                         If TypeOf node Is DefaultLayoutEditorNode Then
                                             Dim editorNode As DefaultLayoutEditorNode = CType(node, DefaultLayoutEditorNode)

                                             ' This is an exact, case-sensitive match on the full
                                             ' name. Only an editor node's VariableName is
                                             ' rewritten; expression text is not changed here.
                                             If e.OldFullName.Equals(editorNode.VariableName.Value) Then
                                                 editorNode.VariableName.Value = e.NewFullName
                                             End If
                                         End If
                                     End Sub)
        End Sub

        Public Function RetrieveVariables() As IList(Of Variable)
            Dim variables As List(Of Variable) = New List(Of Variable)()

            For Each variableName As String In RetrieveVariableNames()
                Dim foundVariable As Variable = Project.VariableManager.GetVariable(variableName)

                ' Names without a matching variable are logged and skipped, so the result can be
                ' shorter than the name set.
                If foundVariable IsNot Nothing Then
                    variables.Add(foundVariable)
                Else
                    'Deal with the fact the variable has maybe been deleted.
                    ErrorManager.LogErrorBackgroundOnly(New Exception(String.Format("Referenced variable ""{0}"" in expression doesn't exist.", variableName)))
                End If
            Next

            Return variables
        End Function

        Public Function RetrieveVariableNames() As System.Collections.Generic.HashSet(Of String)
            Dim variableNames As HashSet(Of String) = New HashSet(Of String)()

            ' TraverseNodes drives the walk over the nodes, so the per-node overload is called
            ' with child recursion off.
            LayoutTree.TraverseNodes(Sub(node) RetrieveVariableNames(node, variableNames, False))

            Return variableNames
        End Function

        Public Sub RetrieveVariableNames(ByVal node As ITreeNode(Of IDefaultLayoutTreeNode), ByVal variableNames As System.Collections.Generic.HashSet(Of String), ByVal recurseThroughChildNodes As Boolean)
            ' Retrieve from IDefaultLayoutTreeNode.VariableName property.
            Dim dataEditorNode As DefaultLayoutEditorNode = TryCast(node, DefaultLayoutEditorNode)
            ' ReSharper disable ExpressionIsAlwaysNull
            If (dataEditorNode Is Nothing = False AndAlso dataEditorNode.VariableName Is Nothing = False) Then
                variableNames.Add(dataEditorNode.VariableName.Value)
            End If
            ' ReSharper restore ExpressionIsAlwaysNull

            ' Reteieve names from all the expression properties this node might have.
            Dim dataExpressionContainer As IExpressionPropertyContainer = TryCast(node, IExpressionPropertyContainer)

            If dataExpressionContainer Is Nothing = False Then
                For Each dataProperty As IExpressionProperty In dataExpressionContainer.ExpressionProperties
                    If dataProperty.Expression IsNot Nothing _
                        AndAlso dataProperty.Expression.Text IsNot Nothing Then
                        Try
                            ' Expressions that fail to parse are skipped without notice, so their
                            ' variables are left out of the name set and out of an export.
                            DefaultLayoutExpressionHelper.TraverseAstNodeForVariableNames(dataProperty.Expression.Parse(ExpressionEngine).Root, variableNames)
                        Catch ex As ExpressionParseException
                            'Could use this to correct the expression or something.
                        End Try
                    End If
                Next
            End If

            ' Recurse through child nodes if needed.
            If recurseThroughChildNodes Then
                For Each childNode In node.ChildNodes
                    RetrieveVariableNames(childNode, variableNames, recurseThroughChildNodes)
                Next
            End If
        End Sub

        Private Shared Function InsertVariable(ByVal rootContainer As ITreeNodeContainer(Of IVariableComponent), ByVal variableInfo As DefaultLayoutVariableInfo) As Boolean
            Dim path As New List(Of String)(variableInfo.FullName.Split("."c))
            ' The last segment of the full name is the variable itself and the rest is the group
            ' path. "Heating.Floor1.Temp" gives the path Heating, Floor1.
            Call path.RemoveAt(path.Count - 1)

            Return InsertVariable(rootContainer.ChildNodes, variableInfo.Variable, path)
        End Function

        Private Shared Function InsertVariable(ByVal collection As ITreeNodeCollection(Of IVariableComponent), ByVal layoutVariable As Variable, ByVal path As List(Of String)) As Boolean
            ' The path is consumed one segment per level, so an empty path means the target
            ' collection has been reached.
            If Not path.Any Then
                ' End of recursion - insert the variable
                If Not collection.Any(Function(v) DirectCast(v, IObjectPropertyContainer).Name.Equals(layoutVariable.Name.Value)) Then
                    collection.Add(layoutVariable)
                    Return True
                Else
                    Return False
                End If
            End If

            Dim groupName As String = path(0)
            Dim group As IVariableComponent = collection.FirstOrDefault(Function(g) DirectCast(g, IObjectPropertyContainer).Name.Equals(groupName))

            ' Missing groups on the path are created empty, so importing a variable can add new
            ' groups to the project's variable tree.
            If group Is Nothing Then
                group = New VariableGroup()
                DirectCast(group, IObjectPropertyContainer).Name = groupName
                collection.Add(group)
            End If

            Call path.RemoveAt(0)
            Return InsertVariable(DirectCast(group, ITreeNodeContainer(Of IVariableComponent)).ChildNodes, layoutVariable, path)
        End Function

        Private Function GetBindingStrings(ByVal layoutVariable As Variable) As IEnumerable(Of String)
            Dim bindingStrings As List(Of String) = New List(Of String)()
            Dim outgoingBindings As IEnumerable(Of IBinding) = layoutVariable.Bindings
            Dim formatter As BindingStringFormatter = New BindingStringFormatter()
            formatter.SourceQueryBuildingOptions = New QueryBuildingOptions() With {.RepresentationMode = QueryRepresentation.Simplified}
            formatter.TargetQueryBuildingOptions = New QueryBuildingOptions() With {.RepresentationMode = QueryRepresentation.Path}

            ' Only bindings that implement IStringFormattable are exported; any others are dropped
            ' without notice. Sources are written in compact form and targets as paths.
            For Each binding As IStringFormattable In outgoingBindings.OfType(Of IStringFormattable)()
                bindingStrings.Add(binding.GetFormattedString(formatter))
            Next

            Return bindingStrings
        End Function

        Private Sub RestoreBindings(ByVal bindingStrings As IEnumerable(Of String))
            Dim rebuilder As ProjectBindingRestorationHelper = New ProjectBindingRestorationHelper(Project)

            ' The sequence must be a List(Of String) at runtime, because DirectCast throws
            ' InvalidCastException for any other type.
            Call rebuilder.RestoreBindings(DirectCast(bindingStrings, List(Of String)), New BindingCreationOptions() With {.ForceBinding = False, .UpdateDirection = BindingUpdateDirection.TargetFromSource})
        End Sub
    End Class
End Namespace
