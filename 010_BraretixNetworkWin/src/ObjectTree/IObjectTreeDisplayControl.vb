Namespace ObjectTree

    ''' <summary>
    ''' Provides a control with a tree manager to drive undergoing BindableStateChanges of the global tree.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' Apply this interface to any <see cref="Control"/> class by 
    ''' implementing it.
    ''' </para>
    ''' <para>
    ''' Use this control when you need to delegate BindableStateChanges to parent tree managers 
    ''' (using <see cref="TreeManager"/> property).
    ''' </para>
    ''' </remarks>
    Public Interface IObjectTreeDisplayControl

        ''' <summary>
        ''' Gets or sets the tree manager which the control is attached to.
        ''' </summary>
        ''' <remarks></remarks>
        Property TreeManager() As DisplayableObjectTreeManager


    End Interface

End Namespace
