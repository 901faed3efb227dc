Namespace ObjectTree

    ''' <summary>
    ''' Provides the possibility to define if an object can be deleted and gives an 
    ''' method to remove it.
    ''' </summary>
    ''' <remarks>
    ''' <para>Use this interface in order to support remove from a control tree.</para>
    ''' </remarks>
    Public Interface IRemovableObject

        ''' <summary>
        ''' Defines if the object can be deleted or not.
        ''' </summary>
        ''' <value>
        ''' <para><c>true</c> indicates the object supports remove from the object tree.</para>
        ''' <para>
        ''' <c>false</c> indicates the object does not support remove from the object tree.
        ''' Therefore, on remove errors occur if the parent is not the object tree or if
        ''' the object is asked to remove its children.
        ''' </para>
        ''' </value>
        ''' <remarks></remarks>
        Property SupportsRemove() As Boolean

        ''' <summary>
        ''' Asks remove by the object tree to remove this object given that it is
        ''' allowed to do so.
        ''' </summary>
        ''' <param name="allowedToAskConfirmation"><c>true</c> to allow the object 
        ''' to ask for remove confirmation; otherwise, <c>false</c>. This value is 
        ''' always <c>true</c> by default.</param>
        ''' <remarks></remarks>
        Sub Remove(allowedToAskConfirmation As Boolean)

    End Interface

End Namespace
