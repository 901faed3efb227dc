Imports System

Namespace Bindings

    ''' <summary>
    ''' Class used tpo help with custom formatting of the binding object
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BindingStringFormatter
        Implements Braretix.Shared.Tools.IStringFormatter
        'This class is used when we are asked to serialize a binding based on a string representation of the target / the source
        ''' <summary>
        ''' Indcates the query building options used to create the string representing the source
        ''' </summary>
        Private m_SourceQueryBuildingOptions As New Queries.QueryBuildingOptions
        ''' <summary>
        ''' Indicates the query building options used to create the strign representing the target
        ''' </summary>
        Private m_TargetQueryBuildingOptions As New Queries.QueryBuildingOptions

        'Provide an implementation of fromat object string

        ''' <summary>
        ''' Gets or sets the query building options used to create the string representing the source
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SourceQueryBuildingOptions() As Queries.QueryBuildingOptions
            Get
                Return m_SourceQueryBuildingOptions
            End Get
            Set(ByVal value As Queries.QueryBuildingOptions)
                m_SourceQueryBuildingOptions = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the query building options used to create the string representing the target
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TargetQueryBuildingOptions() As Queries.QueryBuildingOptions
            Get
                Return m_TargetQueryBuildingOptions
            End Get
            Set(ByVal value As Queries.QueryBuildingOptions)
                m_TargetQueryBuildingOptions = value
            End Set
        End Property


        ''' <summary>
        ''' Get a string representing the object that was supplied ot the object
        ''' </summary>
        ''' <param name="obj">The binding to format</param>
        ''' <returns>A string representing the parameter tree</returns>
        ''' <remarks></remarks>
        Private Function FormatObjectString(ByVal obj As Object) As String Implements Tools.IStringFormatter.FormatObjectString
            If obj Is Nothing Then Throw New ArgumentNullException("obj", "Undefined parameter")
            Dim binding = TryCast(obj, IBinding)
            If binding Is Nothing Then Throw New ArgumentException(String.Format("{0} cannot format object of type {1}", Me.GetType().FullName, obj.GetType().FullName), "obj")
            Return FormatBinding(binding)
        End Function

        ''' <summary>
        ''' Function used to format a binding into a string (syntax is ((Source=Rep,Target=Rep),Option1=Value1,Option2=Value2, ...)
        ''' </summary>
        ''' <param name="binding">The binding to format</param>
        ''' <returns>the string representing the binding</returns>
        ''' <remarks></remarks>
        Public Function FormatBinding(ByVal binding As IBinding) As String
            Dim bindingParameters = GetBindingParameters(binding)
            Return FormatBindingParameters(bindingParameters)
        End Function


        ''' <summary>
        ''' Returns the binding (or multiple binding) related parameter tree (used to apref with serialisation sub modules
        ''' </summary>
        ''' <param name="binding">The binding(s) to translate into a parameter collection</param>
        ''' <returns>The parameter collection representing the bindings</returns>
        ''' <remarks></remarks>
        Public Function GetBindingParameters(ByVal binding As IBinding) As Tools.ParameterInfoCollection
            'for each binding we will create a list with
            '   - at first level the (Source,Target, and then all other Bindinng properties)
            'Check the state of the binding
            Dim sourceRep As String = String.Empty
            ' A missing end has no queryable object, so its stored representation is written back
            ' unchanged instead of building a query.
            If TypeOf binding.Source Is MissingBindingSource Then
                sourceRep = CType(binding.Source, MissingBindingSource).MissingObjectRepresentation
            Else
                ' The result is ignored: if the query cannot be built, sourceRep keeps the value
                ' it was initialised with.
                TryGetBindableObjectQuery(binding.Source, Me.SourceQueryBuildingOptions, sourceRep)
            End If


            Dim targetRep As String = String.Empty
            If TypeOf binding.Target Is MissingBindingTarget Then
                targetRep = CType(binding.Target, MissingBindingTarget).MissingObjectRepresentation
            Else
                ' Same rule as the source: a failed query leaves targetRep at its initial value.
                TryGetBindableObjectQuery(binding.Target, Me.TargetQueryBuildingOptions, targetRep)
            End If

            Dim bindingParameters As New Tools.ParameterInfoCollection()
            'We will always store the source/target by name)
            bindingParameters.Add(New Tools.NamedParameterInfo("Source", sourceRep, True))
            bindingParameters.Add(New Tools.NamedParameterInfo("Target", targetRep, True))
            ' The default mode is both flags together and is left out of the text, so a reader
            ' must treat a missing UpdateMode as OnSourceChange Or OnTargetChange. Any other mode
            ' is stored as its integer flag value.
            If binding.UpdateMode <> (BindingUpdateMode.OnSourceChange Or BindingUpdateMode.OnTargetChange) Then
                'Only if the update mode is not the default value we will save it
                bindingParameters.Add(New Tools.NamedParameterInfo("UpdateMode", CStr(CInt(binding.UpdateMode)), False))
            End If
            Return bindingParameters
        End Function


        ''' <summary>
        ''' This functtion makes use of a parameter tree to generate a string for it in our new standard syntax
        ''' </summary>
        ''' <param name="bindingParameters"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FormatBindingParameters(ByVal bindingParameters As Tools.ParameterInfoCollection) As String
            'Here we will format according to our string syntax standard
            'Syntax is alway : (Source=Rep,Target=Rep, other parameter(s))
            Dim formattingOption = New Tools.ParameterStringFormatingOptions With {.Format = Tools.ParameterStringFormat.NamedParametersOnly} 'Use a format that ig givign the highest clarity (even with verbosity, we may loose a lot of context if we start using only unnamed params)
            ' Named parameters only, which is the same format ScanBindingParameters reads, so text
            ' produced here can be scanned back.
            Return Tools.ParameterStringTools.FormatParameterString(bindingParameters, formattingOption)
        End Function


        ''' <summary>
        ''' The static version if this function will extract the list of bindign parameters from the source string 
        ''' </summary>
        ''' <param name="bindingSerializationText">The string representing the binding parameter</param>
        ''' <returns>the list of binding parameters
        ''' This function may throw exceptions in case the supplier text is not formatted properly (should be tested with try catch or anticipated with format validation function)</returns>
        ''' <remarks></remarks>
        Public Shared Function ScanBindingParameters(ByVal bindingSerializationText As Object) As Tools.ParameterInfoCollection
            'Here we will format according to our string syntax standard
            'Syntax is alway : (Source=Rep,Target=Rep, other parameter(s))
            Dim formattingOption = New Tools.ParameterStringFormatingOptions With {.Format = Tools.ParameterStringFormat.NamedParametersOnly} 'Use a format that is giving the highest clarity (even with verbosity, we may loose a lot of context if we start using only unnamed params)
            ' The argument is typed Object and converted with CStr, so any value VB can convert to
            ' a string is accepted. Badly formed text throws from the scanner.
            Return Tools.ParameterStringTools.ScanParameterString(CStr(bindingSerializationText), formattingOption)
        End Function

        ''' <summary>
        ''' Function used to get the query for any source/target
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <param name="options"></param>
        ''' <param name="query"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function TryGetBindableObjectQuery(ByVal obj As Object, ByVal options As Queries.QueryBuildingOptions, ByRef query As String) As Boolean
            'see if the object state allows bindings to be used
            'If not return false
            Try
                ' Both a failed cast to IQueryableTarget and an exception from BuildQuery end up
                ' in the catch, return False and leave query untouched.
                query = CType(obj, Queries.IQueryableTarget).BuildQuery(options)
                Return True
            Catch ex As Exception

            End Try
            Return False
        End Function


    End Class
End Namespace
