Imports Braretix.Shared.Properties

Namespace ObjectTree

    ''' <summary>
    ''' Defines an interface for displaying an entire property container.
    ''' </summary>
    ''' <remarks>
    ''' <para>Use this interface in order to provide properties to edit to a control bound to a property paged presenter.</para>
    ''' <seealso cref="IObjectTreeDisplayControl"></seealso>
    ''' </remarks>
    Public Interface IPropertyContainerDisplayControl
        Inherits IObjectTreeDisplayControl

#Region "Properties"

        ''' <summary>
        ''' Defines a property container to be displayed by a control.
        ''' </summary>
        ''' <value>
        ''' A valid instance of the <see cref="IObjectPropertyContainer"/> interface.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        Property PropertyContainer() As IObjectPropertyContainer

#End Region

#Region "Methods"

        ''' <summary>
        ''' Use this method to suspend layout logic before changing whole properies collection of the control.
        ''' </summary>
        Sub SuspendLayoutLogic()

        ''' <summary>
        ''' Use this method to pend a resume layout logic for layout reconstruction.
        ''' </summary>
        Sub QueueResumeLayoutLogic()

#End Region '/Methods

    End Interface

End Namespace
