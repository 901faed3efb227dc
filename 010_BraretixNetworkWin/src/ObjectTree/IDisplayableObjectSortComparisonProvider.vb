Namespace ObjectTree

    ''' <summary>
    ''' Provides a sort comparison to <see cref="DisplayableObjectTreeManager" />.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' Use this interface to specify how a class provider will sort its 
    ''' displayable object collection.
    ''' </para>
    ''' </remarks>
    ''' <seealso cref="IDisplayableObject.DisplayableObjects">DisplayableObjects</seealso>
    Public Interface IDisplayableObjectSortComparisonProvider

        ''' <summary>
        ''' Gets the display sort comparison.
        ''' </summary>
        ''' <seealso cref="IDisplayableObject.DisplayableObjects">DisplayableObjects</seealso>
        ReadOnly Property Comparison() As Comparison(Of IDisplayableObject)

    End Interface

End Namespace
