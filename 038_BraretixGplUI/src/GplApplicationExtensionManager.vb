' Finds types that implement IApplicationExtension in the DLLs of the application's Extensions
' folder, orders them by the references between their assemblies, then creates each one with the
' GplApplication and registers it. GplApplicationExtensionTypeCollection loads the assemblies and
' collects and sorts the types. The manager creates the instances, calls Register, and keeps each
' success in RegisteredExtensions. UnregisterApplicationExtensions later calls Unregister on those
' instances and empties the list. A failure in one file, in sorting or in one extension is logged
' and does not stop the others.
Imports System.IO
Imports System.Reflection
Imports Braretix.Gpl.UI.Logging
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Assemblies
Imports NLog


''' <summary>
''' Implements the logic regarding the management of the <see cref="GplApplication">GplApplication</see> extensions.
''' </summary>
''' <remarks></remarks>
Public Class GplApplicationExtensionManager
    

#Region "Fields"
    Private m_Application As GplApplication
    ''' <summary>
    ''' Holds only extensions whose constructor and Register both returned normally. The
    ''' RegisteredExtensions property returns this same list, so callers can change it.
    ''' </summary>
    Private m_RegisteredExtensions As New List(Of IApplicationExtension)
#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the <see cref="GplApplication">GplApplication</see> instance for which this manager has been 
    ''' created.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Application() As GplApplication
        Get
            Return m_Application
        End Get
    End Property

    ''' <summary>
    ''' Gets registered application extensions.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property RegisteredExtensions() As List(Of IApplicationExtension)
        Get
            Return m_RegisteredExtensions
        End Get
    End Property

    Private Property Logger() As Logger = NLog.LogManager.GetLogger(LoggerNameProvider.GplApplication)

#End Region

#Region "Events declaration"
    Public Delegate Sub ApplicationExtensionsRegistrationCompletedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised when application extensions registration has been completed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ApplicationExtensionsRegistrationCompleted As ApplicationExtensionsRegistrationCompletedEventHandler

#End Region

#Region "Constructor"
    Public Sub New(ByVal application As GplApplication)
        m_Application = application

    End Sub
#End Region

#Region "Methods"
    Public Sub RegisterApplicationExtensions()

        ' Registers extensions located in the 'Extensions' sub-folder.

        Logger.Trace("Registering application extensions...")
        ' The folder is resolved against the application's own directory. When it is missing,
        ' scanning is skipped but the completion event below is still raised.
        Dim extensionsFolder = Path.Combine(My.Application.Info.DirectoryPath, "Extensions")
        If Directory.Exists(extensionsFolder) Then
            RegisterExtensionsFromFolder(extensionsFolder, "*.dll")
        End If

        Logger.Trace("Done registering application extensions.")

        ' Raised even when no extension was found or every one failed, so listeners cannot use it
        ' as a success signal.
        RaiseEvent ApplicationExtensionsRegistrationCompleted(Me, EventArgs.Empty)

    End Sub

    Public Sub RegisterExtensionsFromFolder(folder As String, filePattern As String)

        Dim extensionTypes As New GplApplicationExtensionTypeCollection

        Logger.Trace("Searching for application extensions matching {1} in {0}...", folder, filePattern)

        ' AddFromFolder keeps the types of the files that loaded and reports the failing files
        ' together afterwards. An AggregateException therefore only costs those files: its
        ' FileLoadException entries are logged as warnings and registration goes on. Any other
        ' exception, such as the folder not being readable, ends this method.
        Try
            extensionTypes.AddFromFolder(folder, filePattern)
        Catch ex As AggregateException
            For Each innerEx As Exception In ex.InnerExceptions
                If TypeOf innerEx Is FileLoadException Then
                    Logger.Warn(innerEx.Message, innerEx)
                End If
            Next
        Catch ex As Exception
            Logger.Error(String.Format("Failed gathering application extensions from {0} : {1}", folder, ex.Message), ex)
            Exit Sub
        End Try

        Logger.Trace("{0} application extensions found.", extensionTypes.Count)

        If extensionTypes.Count <> 0 Then

            Logger.Trace("Ordering application extensions...")
            Try
                ' If sorting throws, the collection has not yet been cleared, so registration goes
                ' on in discovery order.
                extensionTypes.SortByDependencies()
            Catch ex As Exception
                Logger.Error(String.Format("Failed ordering application extensions : {0}", ex.Message), ex)
            End Try

            Logger.Trace("Registering application extensions...")
            ' Each type is registered inside its own Try, so one bad extension is logged and the
            ' remaining ones are still processed.
            For Each extensionType As Type In extensionTypes
                Try
                    Me.RegisterExtension(extensionType)
                Catch ex As Exception
                    Logger.Error(ex.Message, ex)
                End Try
            Next
        End If

    End Sub

    Private Sub RegisterExtension(applicationExtensionType As Type)

        If Not GetType(IApplicationExtension).IsAssignableFrom(applicationExtensionType) Then Throw New ArgumentException(String.Format("The type '{0}' does not implements IApplicationExtension", applicationExtensionType.FullName), NameOf(applicationExtensionType))

        Dim extension As IApplicationExtension

        Try
            Logger.Trace("Application extension implementation found: '{0}'. Creating instance...", applicationExtensionType.FullName)
            ' The type needs a public constructor taking exactly one GplApplication. Otherwise
            ' GetConstructor returns Nothing and the Invoke call fails. That failure, like one
            ' raised by the constructor itself, is rethrown with the type name.
            extension = DirectCast(applicationExtensionType.GetConstructor(New Type() {GetType(GplApplication)}).Invoke(New Object() {Me.Application}), IApplicationExtension)
            Logger.Trace("Application extension '{0}' created successfully.", applicationExtensionType.FullName)
        Catch ex As Exception
            Throw New Exception(String.Format("Error creating application extension '{0}': {1}", applicationExtensionType.FullName, ex.Message), ex)
        End Try

        Try
            Logger.Trace("Registering application extension '{0}'...", applicationExtensionType.FullName)
            extension.Register()
            Logger.Trace("Application extension '{0}' successfully registered.", applicationExtensionType.FullName)
            ' The instance is stored only after Register returns, so an extension whose Register
            ' threw is never passed to Unregister.
            Me.RegisteredExtensions.Add(extension)
        Catch ex As Exception
            Throw New Exception(String.Format("Error registering application extension '{0}': {1}", applicationExtensionType.FullName, ex.Message), ex)
        End Try

    End Sub

    Public Sub UnregisterApplicationExtensions()

        Logger.Trace("Unregistering application extensions...")

        ' Extensions are unregistered in registration order. A throwing Unregister is logged and
        ' the loop moves to the next one.
        For Each extension In Me.RegisteredExtensions
            Try
                extension.Unregister()
            Catch ex As Exception
                Logger.Error(String.Format("Error unregistering application extension '{0}': {1}", extension.GetType.FullName, ex.Message), ex)
            End Try
        Next

        ' The list is emptied even when some Unregister calls failed, so a second call does
        ' nothing.
        Me.RegisteredExtensions.Clear()

        Logger.Trace("Done unregistering application extensions.")

    End Sub

#End Region

End Class

''' <summary>
''' A list of distinct extension types, filled from folders, files or assemblies and reorderable by
''' assembly references.
''' </summary>
Public Class GplApplicationExtensionTypeCollection
    Inherits List(Of Type)
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub AddFromFolder(folder As String, filePattern As String)
        Dim errors As New List(Of Exception)
        For Each filename In Directory.GetFiles(folder, filePattern)
            Try
                Me.AddFromFile(filename)
            Catch ex As Exception
                ' Each failure is wrapped as a FileLoadException that carries the file name. The
                ' caller filters on that type, and the loop goes on with the next file.
                errors.Add(New FileLoadException(String.Format("Failed gathering application extensions from {0}: {1}", filename, ex.Message), filename, ex))
            End Try
        Next

        If errors.Count <> 0 Then
            Throw New AggregateException(String.Format("Errors occured while gathering application extensions from {0}", folder), errors)
        End If
    End Sub

    Public Sub AddFromFile(filename As String)
        Dim assembly = System.Reflection.Assembly.LoadFrom(filename)
        Me.AddFromAssembly(assembly)
    End Sub

    Public Sub AddFromAssembly(asm As Assembly)
        For Each type In ReflectionTools.GetAssemblyLoadableTypes(asm)
            Dim iface = GetType(IApplicationExtension)
            ' Keeps every type assignable to IApplicationExtension except the interface itself;
            ' Add then drops duplicates.
            If iface.IsAssignableFrom(type) AndAlso type IsNot iface Then
                Me.Add(type)
            End If
        Next
    End Sub

    Public Overloads Sub Add(extensionType As Type)
        ' Duplicates are ignored. For example, a type reached twice through the same assembly is
        ' stored once. AddRange calls the base List methods and skips this check.
        If Not GetType(IApplicationExtension).IsAssignableFrom(extensionType) Then Throw New ArgumentException(String.Format("Type {0} does not implement the IApplicationExtension interface", extensionType), extensionType.FullName)
        If Not Me.Contains(extensionType) Then
            MyBase.Add(extensionType)
        End If
    End Sub

    Public Sub SortByDependencies()
        If Me.Count = 0 Then Exit Sub

        Dim dependencyInfo As New AssemblyDependencyInfoCollection()

        For Each extensionType In Me
            ' Dependency data is built once per assembly, so several extension types in one DLL
            ' share one entry.
            If Not dependencyInfo.HasAssemblyDependencyInfo(extensionType.Assembly) Then


                Dim info = New AssemblyDependencyInfo(extensionType.Assembly)
                dependencyInfo.Add(info)
                Dim refAsmNames = extensionType.Assembly.GetReferencedAssemblies()
                For Each refAsmName In refAsmNames

                    ' Only references to assemblies that themselves supply a type in this
                    ' collection are recorded, matched by full assembly name. For example, if
                    ' A.dll references B.dll and System.dll and only B.dll contains an extension,
                    ' A gets a single dependency on B.
                    Dim refAsm = Me.FirstOrDefault(Function(t) String.Equals(t.Assembly.FullName, refAsmName.FullName))
                    If refAsm IsNot Nothing Then
                        info.Dependencies.Add(refAsm.Assembly)
                    End If
                Next

            End If
        Next

        ' The resulting assembly order is whatever AssemblyDependencyInfoCollection produces from
        ' these dependencies.
        dependencyInfo.SortByDependencies()

        Dim sortedTypes As New List(Of Type)

        For Each asmInfo In dependencyInfo
            ' Types are regrouped by assembly in the sorted order. Where keeps their original
            ' order inside each assembly, so types X and Y from one DLL stay in that relative
            ' order.
            sortedTypes.AddRange(Me.Where(Function(t) t.Assembly Is asmInfo.Assembly))
        Next

        ' The contents are replaced only after the new order is complete.
        Me.Clear()
        Me.AddRange(sortedTypes)
    End Sub

End Class
