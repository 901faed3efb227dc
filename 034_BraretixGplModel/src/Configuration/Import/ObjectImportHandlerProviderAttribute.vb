Namespace Configuration.Import
    ''' <summary>
    ''' An attribute that links together an object that can be imported and its <see cref="ImportHandler"/>
    ''' </summary>
    ''' <remarks>
    ''' Decorate objects than can be imported using a <see cref="ObjectImportHandlerProviderAttribute"/>. The attribute must
    ''' define the name of the methods to use to create import handlers.
    ''' </remarks>
    Public Class ObjectImportHandlerProviderAttribute
        Inherits System.Attribute

        Private _ProvideImportHandlerMethodName As String
        Public ReadOnly Property ProvideImportHandlerMethodName As String
            Get
                Return Me._ProvideImportHandlerMethodName
            End Get
        End Property

        Private _ProvideImportContextsMethodName As String
        Public ReadOnly Property ProvideImportContextsMethodName As String
            Get
                Return Me._ProvideImportContextsMethodName
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of <see cref="ObjectImportHandlerProviderAttribute"/>.
        ''' </summary>
        ''' <param name="provideImportHandlerMethodName">The name of the method that will create the <see cref="ImportHandler"/> that can handle an object to import from a <see cref="Project"/>.</param>
        Public Sub New(ByVal provideImportHandlerMethodName As String)
            Me.New(provideImportHandlerMethodName, Nothing)
        End Sub

        ''' <summary>
        ''' Creates a new instance of <see cref="ObjectImportHandlerProviderAttribute"/>.
        ''' </summary>
        ''' <param name="provideImportHandlerMethodName">The name of the method that will create the <see cref="ImportHandler"/> that can handle an object to import from a <see cref="Project"/>.</param>
        ''' <param name="provideImportContextsMethodName">The name of the method that will return the different import contexts for this object</param>
        Public Sub New(ByVal provideImportHandlerMethodName As String, ByVal provideImportContextsMethodName As String)
            MyBase.New()

            Me._ProvideImportHandlerMethodName = provideImportHandlerMethodName
            Me._ProvideImportContextsMethodName = provideImportContextsMethodName

        End Sub

        ''' <summary>
        ''' Determines if an <see cref="ImportHandler"/> can be provided for a target <see cref="Type"/> of object.
        ''' </summary>
        ''' <param name="objType">The type of object to test.</param>
        ''' <returns>True if an <see cref="ImportHandler"/> can be created for the provided <paramref name="objType"/>. False otherwise.</returns>
        Public Shared Function CanProvideImportHandler(ByVal objType As Type) As Boolean

            If objType Is Nothing Then
                Throw New ArgumentNullException("objType", String.Format("{0} argument cannot be null.", "objType"))
            End If

            ' inherit is True, so an attribute declared on a base type also counts for derived
            ' types.
            Dim v_attribute As ObjectImportHandlerProviderAttribute = CType(objType.GetCustomAttributes(GetType(ObjectImportHandlerProviderAttribute), True).FirstOrDefault(), ObjectImportHandlerProviderAttribute)

            If v_attribute Is Nothing Then
                'The object type does not define the ObjectImportHanlderProviderAttribute
                Return False
            End If

            ' An attribute with an empty handler method name counts as no handler.
            ' ProvideImportHandler returns Nothing in that case but throws when the attribute is
            ' absent.
            If String.IsNullOrEmpty(v_attribute.ProvideImportHandlerMethodName) Then
                'No methodName has been defined to find the information on how to create an import handler.
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Provides an <see cref="ImportHandler"/> for the target type of object.
        ''' </summary>
        ''' <param name="objType">The type of object to get an <see cref="ImportHandler"/> for.</param>
        ''' <param name="project">The <see cref="Project"/> from which objets of type <paramref name="objType"/> would be imported.</param>
        ''' <returns>An <see cref="ImportHandler"/>.</returns>
        ''' <remarks>Throws and exception when and <see cref="ImportHandler"/> cannot be created."/></remarks>
        Public Shared Function ProvideImportHandler(ByVal objType As Type, ByVal project As Project) As ImportHandler
            Return ProvideImportHandler(objType, project, Nothing)
        End Function

        ''' <summary>
        ''' Provides an <see cref="ImportHandler"/> for the target type of object.
        ''' </summary>
        ''' <param name="objType">The type of object to get an <see cref="ImportHandler"/> for.</param>
        ''' <param name="project">The <see cref="Project"/> from which objets of type <paramref name="objType"/> would be imported.</param>
        ''' <param name="context">The context from which objets of type <paramref name="objType"/> would be imported.</param>
        ''' <returns>An <see cref="ImportHandler"/>.</returns>
        ''' <remarks>Throws an exception when an <see cref="ImportHandler"/> cannot be created."/></remarks>
        Public Shared Function ProvideImportHandler(ByVal objType As Type, ByVal project As Project, ByVal context As String) As ImportHandler

            If objType Is Nothing Then
                Throw New ArgumentNullException("objType", String.Format("{0} argument cannot be null.", "objType"))
            End If

            If project Is Nothing Then
                Throw New ArgumentNullException("project", String.Format("{0} argument cannot be null.", "project"))
            End If

            Dim v_attribute As ObjectImportHandlerProviderAttribute = CType(objType.GetCustomAttributes(GetType(ObjectImportHandlerProviderAttribute), True).FirstOrDefault(), ObjectImportHandlerProviderAttribute)

            If v_attribute Is Nothing Then
                Throw New ArgumentException(String.Format("{0} does not have a {1} defined.", objType.FullName, GetType(ObjectImportHandlerProviderAttribute).Name), "objType")
            End If

            If String.IsNullOrEmpty(v_attribute.ProvideImportHandlerMethodName) Then
                'no handler for the provided type
                Return Nothing
            End If

            ' Only static methods are found, public or not, including inherited ones through
            ' FlattenHierarchy. Several overloads with this name make GetMethod throw
            ' AmbiguousMatchException.
            Dim methodInfo As Reflection.MethodInfo = objType.GetMethod(v_attribute.ProvideImportHandlerMethodName, Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.FlattenHierarchy)

            ' The parameter must accept a Project, and the return type must be assignable to
            ' ImportHandler.
            Dim methodAcceptsProjectOnlyCriteria As Boolean = (methodInfo IsNot Nothing AndAlso methodInfo.GetParameters.Length = 1 AndAlso methodInfo.GetParameters(0).ParameterType.IsAssignableFrom(GetType(Project)) AndAlso GetType(ImportHandler).IsAssignableFrom(methodInfo.ReturnType))

            ' The second parameter must be exactly String. A base or derived type fails this test.
            Dim methodAcceptsProjectAndContextCriteria As Boolean = (methodInfo IsNot Nothing AndAlso methodInfo.GetParameters.Length = 2 AndAlso methodInfo.GetParameters(0).ParameterType.IsAssignableFrom(GetType(Project)) AndAlso GetType(String) Is methodInfo.GetParameters(1).ParameterType AndAlso GetType(ImportHandler).IsAssignableFrom(methodInfo.ReturnType))
            ' An empty context is treated the same as no context.
            Dim cotextProvided As Boolean = Not String.IsNullOrEmpty(context)

            Try
                ' With a context, only the two-argument form is accepted, even if a one-argument
                ' form exists. Without a context, the one-argument form is preferred and the
                ' two-argument form gets Nothing. Anything else throws.
                Select Case True
                    Case cotextProvided AndAlso methodAcceptsProjectAndContextCriteria
                        Return CType(methodInfo.Invoke(Nothing, New Object() {project, context}), ImportHandler)
                    Case cotextProvided AndAlso Not methodAcceptsProjectAndContextCriteria
                        Throw New InvalidOperationException(String.Format("The method {0} does not exists on {1} or does not have the proper signature of: Function(project As {2}, context As String) As {3}", v_attribute.ProvideImportHandlerMethodName, objType.FullName, GetType(Project).Name, GetType(ImportHandler).Name))
                    Case Not cotextProvided AndAlso methodAcceptsProjectOnlyCriteria
                        Return CType(methodInfo.Invoke(Nothing, New Object() {project}), ImportHandler)
                    Case Not cotextProvided AndAlso methodAcceptsProjectAndContextCriteria
                        Return CType(methodInfo.Invoke(Nothing, New Object() {project, Nothing}), ImportHandler)
                    Case Else
                        Throw New InvalidOperationException(String.Format("The method {0} does not exists on {1} or does not have the proper signature of: Function(project As {2}) As {3}", v_attribute.ProvideImportHandlerMethodName, objType.FullName, GetType(Project).Name, GetType(ImportHandler).Name))
                End Select

            Catch tEx As Reflection.TargetInvocationException
                ' Callers receive the exception thrown by the provider method rather than the
                ' reflection wrapper. Its stack trace restarts at this line.
                Throw tEx.InnerException
            End Try

        End Function

        ''' <summary>
        ''' Determines if import contexts can be returned by this provider.
        ''' </summary>
        ''' <param name="objType">The <see cref="Type"/> of object.</param>
        ''' <returns>True if the import contexts can be returned. False otherwise.</returns>
        Public Shared Function CanProvideImportContexts(ByVal objType As Type) As Boolean

            If objType Is Nothing Then
                Throw New ArgumentNullException("objType", String.Format("{0} argument cannot be null.", "objType"))
            End If

            Dim v_attribute As ObjectImportHandlerProviderAttribute = CType(objType.GetCustomAttributes(GetType(ObjectImportHandlerProviderAttribute), True).FirstOrDefault(), ObjectImportHandlerProviderAttribute)

            If v_attribute Is Nothing Then
                'The object type does not define the ObjectImportHanlderProviderAttribute
                Return False
            End If

            ' Independent of the handler method. A type can provide a handler without providing
            ' contexts.
            If String.IsNullOrEmpty(v_attribute.ProvideImportContextsMethodName) Then
                'No methodName has been defined to find the information on the contexts
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Provides the list of import contexts for an object type.
        ''' </summary>
        ''' <param name="objType">The object's <see cref="Type"/>.</param>
        ''' <returns>A string array containing the import contexts for the object.</returns>
        Public Shared Function ProvideImportContexts(ByVal objType As Type) As String()

            If objType Is Nothing Then
                Throw New ArgumentNullException("objType", String.Format("{0} argument cannot be null.", "objType"))
            End If

            Dim v_attribute As ObjectImportHandlerProviderAttribute = CType(objType.GetCustomAttributes(GetType(ObjectImportHandlerProviderAttribute), True).FirstOrDefault(), ObjectImportHandlerProviderAttribute)

            If v_attribute Is Nothing Then
                Throw New ArgumentException(String.Format("{0} does not have a {1} defined.", objType.FullName, GetType(ObjectImportHandlerProviderAttribute).Name), "objType")
            End If

            ' Returns Nothing, not an empty array, when no contexts method is named.
            If String.IsNullOrEmpty(v_attribute.ProvideImportContextsMethodName) Then
                'no import contexts for the provided type
                Return Nothing
            End If

            Dim methodInfo As Reflection.MethodInfo = objType.GetMethod(v_attribute.ProvideImportContextsMethodName, Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.FlattenHierarchy)

            ' The method must be static, take no parameters and return a type assignable to
            ' String().
            Dim methodAcceptsNoArgumentCriteria As Boolean = (methodInfo IsNot Nothing AndAlso methodInfo.GetParameters.Length = 0 AndAlso GetType(String()).IsAssignableFrom(methodInfo.ReturnType))

            If Not methodAcceptsNoArgumentCriteria Then
                Throw New InvalidOperationException(String.Format("The method {0} does not exists on {1} or does not have the proper signature of: Function() As String()", v_attribute.ProvideImportContextsMethodName, objType.FullName))
            End If

            Try
                ' Whatever the method returns is passed through, Nothing included.
                Return CType(methodInfo.Invoke(Nothing, New Object() {}), String())

            Catch tEx As Reflection.TargetInvocationException
                Throw tEx.InnerException
            End Try

        End Function

    End Class

End Namespace
