Namespace Model

    ''' <summary>
    ''' Folders and names shared by the toolbox model.
    ''' </summary>
    Friend NotInheritable Class Utilities

        ''' <summary>
        ''' The folder toolbox designs and the toolboxes built from them are kept in.
        ''' </summary>
        Friend Shared ReadOnly Property DesignDirectory As String
            Get
                Return Braretix.Gpl.Model.GeneralSettings.ToolboxDesignDirectory
            End Get
        End Property

        ''' <summary>
        ''' The folder holding .NETFramework\v4.8 reference assemblies (the NuGet package the dotnet SDK restores),
        ''' used where no MSBuild.exe stands beside the runtime.
        ''' </summary>
        Friend Shared ReadOnly Property ReferenceAssembliesDirectory As String
            Get
                Dim packages As String = Environment.GetEnvironmentVariable("NUGET_PACKAGES")
                If String.IsNullOrEmpty(packages) Then packages = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".nuget", "packages")
                Dim package As String = System.IO.Path.Combine(packages, "microsoft.netframework.referenceassemblies.net48")
                If Not System.IO.Directory.Exists(package) Then Return String.Empty
                Return System.IO.Path.Combine(System.IO.Directory.GetDirectories(package).Max(), "build")
            End Get
        End Property

        ''' <summary>
        ''' The Visual Basic reserved words, lower-cased: a generated class may not take one as its name.
        ''' </summary>
        Friend Shared ReadOnly KeyWords As String() = {
            "addhandler", "addressof", "alias", "and", "andalso", "as", "boolean", "byref", "byte", "byval",
            "call", "case", "catch", "cbool", "cbyte", "cchar", "cdate", "cdbl", "cdec", "char", "cint",
            "class", "clng", "cobj", "const", "continue", "csbyte", "cshort", "csng", "cstr", "ctype",
            "cuint", "culng", "cushort", "date", "decimal", "declare", "default", "delegate", "dim",
            "directcast", "do", "double", "each", "else", "elseif", "end", "endif", "enum", "erase",
            "error", "event", "exit", "false", "finally", "for", "friend", "function", "get", "gettype",
            "getxmlnamespace", "global", "gosub", "goto", "handles", "if", "implements", "imports", "in",
            "inherits", "integer", "interface", "is", "isnot", "let", "lib", "like", "long", "loop", "me",
            "mod", "module", "mustinherit", "mustoverride", "mybase", "myclass", "namespace", "narrowing",
            "new", "next", "not", "nothing", "notinheritable", "notoverridable", "object", "of", "on",
            "operator", "option", "optional", "or", "orelse", "overloads", "overridable", "overrides",
            "paramarray", "partial", "private", "property", "protected", "public", "raiseevent",
            "readonly", "redim", "rem", "removehandler", "resume", "return", "sbyte", "select", "set",
            "shadows", "shared", "short", "single", "static", "step", "stop", "string", "structure", "sub",
            "synclock", "then", "throw", "to", "true", "try", "trycast", "typeof", "uinteger", "ulong",
            "ushort", "using", "variant", "wend", "when", "while", "widening", "with", "withevents",
            "writeonly", "xor"}

    End Class

End Namespace
