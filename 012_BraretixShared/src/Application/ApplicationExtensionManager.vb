Imports Braretix.Shared.Logging, NLog, System.IO, System.Security.Permissions, System.Reflection, Braretix.Shared.Tools

Namespace Application

    ''' <summary>
    ''' Acts as entry point of the extension mechanism of the shared library.
    ''' </summary>
    Public Class ApplicationExtensionManager

#Region " Statics, Constants & Members"
        Private Shared _ExtensionTypes As New Dictionary(Of Type, List(Of Type))
        ''' <summary>
        ''' Created instances per extended type; once filled, later calls return this list whatever
        ''' constructor arguments they pass.
        ''' </summary>
        Private Shared _InitializedExtensions As New Dictionary(Of Type, List(Of Object))
        Private Shared _Logger As Logger = LogManager.GetLogger(LoggerNameProvider.Extensions)

        ''' <summary>
        ''' The handler is attached before the scan so an assembly loaded during it is not missed;
        ''' one seen both ways is deduplicated by the Contains check.
        ''' </summary>
        Shared Sub New()
            AddHandler AppDomain.CurrentDomain.AssemblyLoad,
            Sub(sender As Object, e As AssemblyLoadEventArgs)
                RegisterExtensionsFromAssembly(e.LoadedAssembly)
            End Sub
            RegisterExtensionsFromLoadedAssemblies()
        End Sub

#End Region

#Region " Publics Methods "
        ''' <summary>
        ''' Registers all application domain's assemblies that implement the ExtensionAttribute to register the extension they provide.
        ''' </summary>
        Private Shared Sub RegisterExtensionsFromLoadedAssemblies()
            _Logger.Trace("Registering application extensions...")
            For Each asm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                RegisterExtensionsFromAssembly(asm)
            Next
            _Logger.Trace("Done registering application extensions.")
        End Sub

        ''' <summary>
        ''' Looks for assemblies that implements the ExtensionAttribute to register the extension they provide
        ''' </summary>
        ''' <param name="folder">The folder to look into</param>
        ''' <param name="filePattern">File pattern to use: Ex.: "*.dll" to list all DLL or "VB.*.dll" to list thoses beginning by "VB." prefix</param>
        Public Shared Sub RegisterExtensionsFromFolder(ByVal folder As String, ByVal filePattern As String)
            ' A missing folder is ignored silently; subfolders are searched too.
            If Directory.Exists(folder) Then
                Dim Files As String()
                _Logger.Trace("Searching for application extension assemblies matching {1} in {0}...", folder, filePattern)
                Files = Directory.GetFiles(folder, filePattern, SearchOption.AllDirectories)
                _Logger.Trace("{0} possible application extension Aassemblies found.", Files.Length)
                For Each file As String In Files
                    RegisterExtensionsFromFile(file)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Register extensions implemented by the specified assembly. 
        ''' The assembly must implement the ExtensionAttribute to be able to register its extensions.
        ''' </summary>
        ''' <param name="filename">The full path of the assembly file to look into.</param>
        Public Shared Sub RegisterExtensionsFromFile(ByVal filename As String)
            Try
                _Logger.Trace("Loading assembly '{0}'.", filename)
                ' When the assembly is newly loaded, LoadFrom also raises AssemblyLoad, so it is
                ' registered twice; the second pass adds nothing because duplicates are skipped.
                RegisterExtensionsFromAssembly(Reflection.Assembly.LoadFrom(filename))
            Catch ex As Exception
                ' Logged, not rethrown, so one bad file does not stop a folder scan.
                _Logger.Error(String.Format("Error loading assembly '{0}': {1}", filename, ex.Message), ex)
            End Try
        End Sub

        Private Shared Sub RegisterExtensionsFromAssembly(ByVal asm As Reflection.Assembly)
            _Logger.Trace("Browsing ExtensionAttribute of '{0}' for type extension implementation.", asm.FullName)
            Try
                ' Get attribute instance in assembly 
                Dim arrAttributes() As Object = asm.GetCustomAttributes(GetType(ExtensionAttribute), True)
                For Each extensionAttribute As ExtensionAttribute In arrAttributes
                    _Logger.Trace("Found type '{0}' which provides extensions to the type '{1}'.", extensionAttribute.ExtensionType.FullName, extensionAttribute.TypeToExtend.FullName)
                    ' A type pair declared more than once is registered only once; order of first
                    ' registration is kept.
                    If Not _ExtensionTypes.ContainsKey(extensionAttribute.TypeToExtend) Then _ExtensionTypes.Add(extensionAttribute.TypeToExtend, New List(Of Type))
                    If Not _ExtensionTypes(extensionAttribute.TypeToExtend).Contains(extensionAttribute.ExtensionType) Then
                        _ExtensionTypes(extensionAttribute.TypeToExtend).Add(extensionAttribute.ExtensionType)
                    End If
                Next
            Catch ex As Exception
                _Logger.Error(String.Format("Error browsing assembly '{0}': {1}", asm.Location, ex.Message), ex)
            End Try
        End Sub

        ''' <summary>
        ''' Creates one instance of each extension type registered for forType, passing
        ''' constructorParameters to its constructor. The first call fixes the cached list, so
        ''' extensions registered afterwards are never instantiated for that type.
        ''' </summary>
        Public Shared Function InitializeExtensions(ByVal forType As Type, ByVal ParamArray constructorParameters() As Object) As IEnumerable(Of Object)
            If _InitializedExtensions.ContainsKey(forType) Then
                Return _InitializedExtensions(forType)
            ElseIf Not _ExtensionTypes.ContainsKey(forType) Then
                ' Not cached, so extensions registered later for this type can still be created.
                Return New List(Of Object)
            Else
                ' Cached before creation; a failing extension is logged and left out, and is not
                ' retried on later calls.
                _InitializedExtensions.Add(forType, New List(Of Object))
                For Each extensionType As Type In _ExtensionTypes(forType)
                    Try
                        _Logger.Trace("Initializing extension type '{0}'.", extensionType.FullName)
                        Dim obj As Object = Activator.CreateInstance(extensionType, constructorParameters)
                        _InitializedExtensions(forType).Add(obj)
                    Catch ex As Exception
                        _Logger.Error(String.Format("Error initializing extension '{0}': {1}", extensionType.FullName, ex.Message), ex)
                    End Try
                Next
                Return _InitializedExtensions(forType)
            End If
        End Function

#End Region

    End Class

End Namespace
