' Identifies a ViewModel by its data source alone, so the query text it builds and accepts is
' always empty. Both directions need a context that implements IViewModelProvider. Building checks
' that the data source already has a view model and that this view model is the target. Resolving
' looks up the view model and creates it when it is missing.
Imports System
Imports Braretix.Shared.Queries

Namespace Configuration.Common.ViewModel

    ''' <summary>
    ''' Represents a QueryScheme used to built query towards a specific ViewModel object.
    ''' </summary>
    Public Class ViewModelQueryScheme
        Implements IQueryScheme

        ''' <summary>
        ''' Returned through IQueryScheme.Key and set only by the constructor.
        ''' </summary>
        Private m_Key As String

        Public ReadOnly Property Key As String Implements IQueryScheme.Key
            Get
                Return m_Key
            End Get
        End Property

        ''' <summary>
        ''' Cosntruct a new instance of the ViewModelQueryScheme.
        ''' </summary>
        ''' <param name="key">The key of this scheme.</param>
        Public Sub New(key As String)
            m_Key = key
        End Sub

        Public Function BuildObjectQuery(dataSource As Object, targetObject As Object, context As Object, options As QueryBuildingOptions) As String Implements IQueryScheme.BuildObjectQuery
            Dim targetViewModel As ComponentViewModel
            Dim viewModelProvider As IViewModelProvider

            ' Test for valid context.
            viewModelProvider = TryCast(context, IViewModelProvider)
            If (viewModelProvider Is Nothing) Then
                ' A null context is reported as Unknown in the message.
                Throw New InvalidOperationException(String.Format("{0} cannot build query from a context of {1}.", MyClass.GetType().FullName, If(context IsNot Nothing, context.GetType().FullName, "Unknown")))
            End If

            ' Test sourceObject.
            targetViewModel = viewModelProvider.GetViewModel(dataSource, False)
            ' The lookup passes False, so building never creates a view model; a data source
            ' without one is rejected.
            If (targetViewModel Is Nothing) Then
                Throw New InvalidOperationException(String.Format("{0} cannot build query to an object that is not unassociated with a ViewModel.", MyClass.GetType().FullName))
            End If

            ' Test that is the targetObject is the one contained in ViewModelProvider.
            If (targetViewModel IsNot targetObject) Then
                ' The comparison is by reference, so an object that is equal but distinct is
                ' rejected.
                Throw New InvalidOperationException(String.Format("{0} cannot build query to an object that is not the currently associated ViewModel.", MyClass.GetType().FullName))
            End If


            ' The empty query is the whole result, since the data source alone identifies the view
            ' model.
            Return String.Empty
        End Function

        Public Function ResolveObjectFromQuery(dataSource As Object, context As Object, query As String) As Object Implements IQueryScheme.ResolveObjectFromQuery
            Dim viewModelProvider As IViewModelProvider

            ' Test for valid context.
            viewModelProvider = TryCast(context, IViewModelProvider)
            If (viewModelProvider Is Nothing) Then
                Throw New InvalidOperationException(String.Format("{0} cannot resolve ViewModel from a context of {1}.", MyClass.GetType().FullName, If(context IsNot Nothing, context.GetType().FullName, "Unknown")))
            End If

            ' Null and empty queries are both accepted; any other text throws
            ' InvalidQueryException.
            If (Not String.IsNullOrEmpty(query)) Then
                Throw New InvalidQueryException(String.Format("{0} cannot resolve ViewModel from provided query form : {1}", MyClass.GetType().FullName, query))
            End If

            ' Passing True lets the provider create the view model when the data source does not
            ' have one yet.
            Return viewModelProvider.GetViewModel(dataSource, True)


        End Function

    End Class

End Namespace
