' Marks a property as an editable collection: a Manageable flag plus the names of owner methods
' that list addable content types, add content and remove content. Each of the three public
' methods finds its method by name on the runtime type of the property's owner through reflection,
' public or non-public and shared or instance as Static says. Each checks the parameter count and
' types, throws InvalidOperationException on a mismatch, then invokes the method on the owner, or
' with no target when Static is set. An empty method name makes the call return at once, and a
' missing owner throws.
Imports System.Reflection

Namespace Properties

    ''' <summary>
    ''' Indicates that a property represents a collection whose contents may be added and removed.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or AttributeTargets.Property, AllowMultiple:=False)> _
    Public Class ManageableCollectionAttribute
        Inherits Attribute
        Implements IBooleanAttribute

        ''' <summary>
        ''' Fixed in the constructor, and it alone feeds IBooleanAttribute.IsTrue.
        ''' </summary>
        Private m_Manageable As Boolean
        Public ReadOnly Property Manageable() As Boolean
            Get
                Return m_Manageable
            End Get
        End Property
        ''' <summary>
        ''' The name of the method to invoke that will return a list of addable contents.
        ''' </summary>
        Private m_RequestAddableContentTypeMethodName As String
        ''' <summary>
        ''' The owner method must take exactly one parameter that accepts the property and return
        ''' List(Of Type) or a type derived from it. Nothing or empty makes
        ''' RequestAddableContentTypes return an empty list.
        ''' </summary>
        Public Property RequestAddableContentTypeMethodName() As String
            Get
                Return m_RequestAddableContentTypeMethodName
            End Get
            Set(ByVal value As String)
                m_RequestAddableContentTypeMethodName = value
            End Set
        End Property
        ''' <summary>
        ''' The name of the method to invoke to add a content into the collection 
        ''' if it is possible.
        ''' </summary>
        Private m_AddContentMethodName As String
        ''' <summary>
        ''' The owner method must take exactly three parameters: one that accepts the property, then
        ''' Type or a type derived from it, then Integer.
        ''' </summary>
        Public Property AddContentMethodName() As String
            Get
                Return m_AddContentMethodName
            End Get
            Set(ByVal value As String)
                m_AddContentMethodName = value
            End Set
        End Property

        Private m_RemoveContentMethodName As String

        ''' <summary>
        ''' The owner method must take exactly two parameters, the first accepting the property. Any
        ''' second parameter type passes the check, because every type is assignable to Object.
        ''' </summary>
        Public Property RemoveContentMethodName() As String
            Get
                Return m_RemoveContentMethodName
            End Get
            Set(ByVal value As String)
                m_RemoveContentMethodName = value
            End Set
        End Property
        ''' <summary>
        ''' Tells if the associated methods are static or not.
        ''' </summary>
        Private m_Static As Boolean
        ''' <summary>
        ''' Picks BindingFlags.Static or Instance for all three lookups, and decides whether Invoke
        ''' gets Nothing or the owner as target. If the flag does not match how the method is
        ''' declared, GetMethod returns Nothing and the call throws InvalidOperationException.
        ''' </summary>
        Public Property [Static]() As Boolean
            Get
                Return m_Static
            End Get
            Set(ByVal value As Boolean)
                m_Static = value
            End Set
        End Property

        ''' <summary>
        ''' ElementsName, MaxCount and MinCount are only stored, and nothing in this class reads
        ''' them.
        ''' </summary>
        Public Property ElementsName() As String
        Public Property MaxCount() As Integer
        Public Property MinCount() As Integer
        ''' <summary>
        ''' Creates a new instance of the attribute.
        ''' </summary>
        ''' <param name="manageable">Indicates if the collection is manageable or not</param>
        Public Sub New(ByVal manageable As Boolean)
            m_Manageable = manageable
        End Sub

#Region "IBooleanAttribute Implementation"

        Private ReadOnly Property IBooleanAttribute_IsTrue() As Boolean Implements IBooleanAttribute.IsTrue
            Get
                Return Manageable
            End Get
        End Property

#End Region


        Public Function RequestAddableContentTypes(ByVal prop As ObjectProperty) As List(Of Type)

            ' With no method configured the result is an empty list, and the owner is not checked
            ' at all.
            If String.IsNullOrEmpty(RequestAddableContentTypeMethodName) Then
                Return New List(Of Type)
            End If

            'Ensure owner exists in order to cerate method 
            If prop.Owner Is Nothing Then
                Throw New InvalidOperationException("Cannot request addable content types on a property when its owner is unknown")
            End If

            ' FlattenHierarchy lets shared lookups also find public and protected shared methods
            ' declared on base types of the owner. Lookup is by name alone, so several overloads
            ' with that name make GetMethod throw AmbiguousMatchException.
            Dim bindingFlags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy Or If(Me.[Static], BindingFlags.[Static], BindingFlags.Instance)
            Dim methodInfo As MethodInfo = prop.Owner.GetType().GetMethod(RequestAddableContentTypeMethodName, bindingFlags)

            Dim isValid As Boolean
            ' Example: Foo(p As ObjectProperty) As List(Of Type) passes, and so does Foo(p As
            ' Object) As List(Of Type), because Object accepts the property. Foo() fails on the
            ' count, and Foo(p As ObjectProperty) As IList(Of Type) fails on the return type.
            If methodInfo Is Nothing Then
                'throw the exception below
            ElseIf methodInfo.GetParameters().Length = 1 Then

                'More specific signature validation
                If Not methodInfo.GetParameters()(0).ParameterType.IsAssignableFrom(prop.GetType()) Then
                    'throw the exception below
                ElseIf Not GetType(List(Of Type)).IsAssignableFrom(methodInfo.ReturnType) Then
                    'throw the exception below
                Else
                    isValid = True
                End If
            End If

            If Not isValid Then
                Throw New InvalidOperationException(String.Format("The method '{0}' used for requesting addable content on property '{1}' of the type {2} does not exist or does not have the signature MethodName(ObjectProperty) As List(Of Type)", Me.RequestAddableContentTypeMethodName, prop.Name, prop.Owner.GetType().Name))
            End If

            ' The cast cannot fail, since the return type was checked above. A Nothing returned by
            ' the owner method is passed on as is.
            Return DirectCast(methodInfo.Invoke(If(Me.[Static], Nothing, prop.Owner), New Object() {prop}), List(Of Type))

        End Function

        Public Sub AddContent(ByVal prop As ObjectProperty, _
                              ByVal contentType As Type, _
                              ByVal insertionIndex As Integer)

            ' Nothing to do, so the call is skipped without touching the owner.
            If String.IsNullOrEmpty(AddContentMethodName) Then
                Return
            End If

            'Ensure owner exists in order to cerate method 
            If prop.Owner Is Nothing Then
                Throw New InvalidOperationException("Cannot add content to a property when its owner is unknown")
            End If

            Dim bindingFlags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy Or If(Me.[Static], BindingFlags.[Static], BindingFlags.Instance)
            Dim methodInfo As MethodInfo = prop.Owner.GetType().GetMethod(AddContentMethodName, bindingFlags)
            Dim isValid As Boolean
            ' Example: Add(p As ObjectProperty, t As Type, i As Integer) passes. Add(p As
            ' ObjectProperty, t As Type, i As Long) fails, because Integer is assignable only to a
            ' parameter of type Integer.
            If methodInfo Is Nothing Then
                'throw the exception below
            ElseIf methodInfo.GetParameters().Length = 3 Then

                'More specific signature validation
                If Not methodInfo.GetParameters()(0).ParameterType.IsAssignableFrom(prop.GetType()) Then
                    'throw the exception below
                ElseIf Not GetType(Type).IsAssignableFrom(methodInfo.GetParameters()(1).ParameterType) Then
                    'throw the exception below
                ElseIf Not GetType(Integer).IsAssignableFrom(methodInfo.GetParameters()(2).ParameterType) Then
                    'throw the exception below
                Else
                    isValid = True
                End If
            End If

            If Not isValid Then
                Throw New InvalidOperationException(String.Format("The method '{0}' used to add content to property '{1}' of the type {2} does not exist or does not have the signature MethodName(ObjectProperty, Type, Integer)", AddContentMethodName, prop.Name, prop.Owner.GetType().Name))
            End If

            ' insertionIndex is passed unchecked, so the owner method alone decides which range is
            ' valid. Exceptions raised inside it arrive wrapped in TargetInvocationException,
            ' because nothing here unwraps them.
            methodInfo.Invoke(If(Me.[Static], Nothing, prop.Owner), New Object() {prop, contentType, insertionIndex})

        End Sub

        Public Sub RemoveContent(ByVal prop As ObjectProperty, ByVal content As Object)

            If String.IsNullOrEmpty(RemoveContentMethodName) Then
                Return
            End If

            'Ensure owner exists in order to cerate method 
            If prop.Owner Is Nothing Then
                Throw New InvalidOperationException("Cannot remove content from a property when its owner is unknown")
            End If

            Dim bindingFlags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy Or If(Me.[Static], BindingFlags.[Static], BindingFlags.Instance)
            Dim methodInfo As MethodInfo = prop.Owner.GetType().GetMethod(RemoveContentMethodName, bindingFlags)
            Dim isValid As Boolean
            If methodInfo Is Nothing Then
                'throw the exception below
            ElseIf methodInfo.GetParameters().Length = 2 Then

                'More specific signature validation
                If Not methodInfo.GetParameters()(0).ParameterType.IsAssignableFrom(prop.GetType()) Then
                    'throw the exception below
                ElseIf Not GetType(Object).IsAssignableFrom(methodInfo.GetParameters()(1).ParameterType) Then
                    'throw the exception below
                Else
                    isValid = True
                End If
            End If

            If Not isValid Then
                Throw New InvalidOperationException(String.Format("The method '{0}' used to remove content from property '{1}' of the type {2} does not exist or does not have the signature MethodName(ObjectProperty, Object)", RemoveContentMethodName, prop.Name, prop.Owner.GetType().Name))
            End If

            ' content must fit the second parameter's type, or Invoke throws ArgumentException.
            ' Exceptions from the owner method stay wrapped in TargetInvocationException.
            methodInfo.Invoke(If(Me.[Static], Nothing, prop.Owner), New Object() {prop, content})

        End Sub
    End Class

End Namespace
