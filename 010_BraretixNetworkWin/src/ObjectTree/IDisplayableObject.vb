Imports Braretix.Shared.Collections
Imports System
Imports System.Drawing.Design


Namespace ObjectTree

    ''' <summary>
    ''' Define an object to be displayed by an object explorer.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Interface IDisplayableObject


        ''' <summary>
        ''' Gets the object tree manager associated with this displayable object.
        ''' </summary>
        ReadOnly Property TreeManager() As DisplayableObjectTreeManager

        ''' <summary>
        ''' Gets the parent of this displayable object.
        ''' </summary>
        ReadOnly Property Parent() As IDisplayableObject


        ''' <summary>
        ''' Gets the name of this displayable object in the explorer.
        ''' </summary>
        ReadOnly Property DisplayName() As String


        ''' <summary>
        ''' Gets the image of this object at design time.
        ''' </summary>
        Property Image() As Image


        ''' <summary>
        ''' Gets or sets a value indicating if the name of this displayable 
        ''' object may be modified.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        ''' <seealso cref="Rename">Rename method</seealso>
        Property AllowRename() As Boolean


        ''' <summary>
        ''' Gets the list of action that can be accomplished on this displayable object.
        ''' </summary>
        ReadOnly Property Actions() As DisplayableObjectActionCollection


        ''' <summary>
        ''' Gets the list of displayable objects children of this displayable object.
        ''' </summary>
        ReadOnly Property DisplayableObjects() As PowerList(Of IDisplayableObject)


        ''' <summary>
        ''' Gets the display control of this displayable object. 
        ''' </summary>
        ReadOnly Property CurrentDisplayControl() As Control


        ''' <summary>
        ''' Unlike Parent, DisplayName and the other read-only members, this flag can be set by
        ''' anyone who holds the interface. The interface does not tie it to CurrentDisplayControl
        ''' or to the children in DisplayableObjects.
        ''' </summary>
        Property Visible As Boolean


        ''' <summary>
        ''' Provides the display control of this object.
        ''' </summary>
        ''' <returns>The <see cref="Windows.Forms.Control">display control</see>.</returns>
        ''' <remarks>
        ''' <para>If the display control has not been instanciated, this method instanciates it.</para>
        ''' <para>On the contrary, if the display control has already been instanciated, this method returns the existing display control.</para>
        ''' </remarks>
        ''' <seealso cref="CurrentDisplayControl">CurrentDisplayControl property</seealso>
        ''' <seealso cref="IDisplayControlProvider.GetDisplayControl">GetDisplayControl method</seealso>
        Function GetDisplayControl() As Control


        ''' <summary>
        ''' Prepares all displayable object changes to the configuration page.
        ''' </summary>
        ''' <param name="recursive">Determines recursivity of this method</param>
        ''' <remarks>
        ''' <para>
        ''' If recursivity parameter is <see langword="true"/>, this method is recursively called on each displayable object children.
        ''' </para>
        ''' </remarks>
        Sub InitChanges(ByVal recursive As Boolean)

        ''' <summary>
        ''' Notify all changes imputed on object view from this filter to the tree manager.
        ''' </summary>
        ''' <param name="recursive">Determines recursivity of this method</param>
        ''' <remarks>
        ''' <para>
        ''' If recursivity parameter is <see langword="true"/>, this method is recursively called on each displayable object children.
        ''' </para>
        ''' </remarks>
        Sub SaveChanges(ByVal recursive As Boolean)

        ''' <summary>
        ''' Cancels the effects of all pending modifications that affect the configuration page .
        ''' </summary>
        ''' <param name="recursive">Determines recursivity of this method</param>
        ''' <remarks>
        ''' <para>
        ''' This method cancels all modifications that have been imputed to the 
        ''' configuration structure of the device and contained by this filter or any of its children.
        ''' </para>
        ''' <para>
        ''' If recursivity parameter is <see langword="true"/>, this method is recursively called on each displayable object children.
        ''' </para>
        ''' </remarks>
        Sub CancelChanges(ByVal recursive As Boolean)

        ''' <summary>
        ''' Renames the displayable object to a new given name.
        ''' </summary>
        ''' <param name="newName">The new name to be given to this object.</param>
        ''' <exception cref="ArgumentException">The given name is invalid.</exception>
        ''' <remarks>
        ''' <para>Call this method in order to imput a rename modification to this object.</para>
        ''' </remarks>
        Sub Rename(newName As String)

        ''' <summary>
        ''' The message of the object's last failed validation; Nothing or empty when it is valid.
        ''' </summary>
        ReadOnly Property ErrorMessage() As String


    End Interface

End NameSpace
