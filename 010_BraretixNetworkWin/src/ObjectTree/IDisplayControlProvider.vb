Imports System
Imports System.Drawing.Design


Namespace ObjectTree

    ''' <summary>
    ''' Provide a displable object with it's display control.
    ''' </summary>
    ''' <seealso cref="IDisplayableObject.CurrentDisplayControl">CurrentDisplayControl property</seealso>
    ''' <seealso cref="IDisplayableObject.GetDisplayControl">GetDisplayControl method</seealso>
    Public Interface IDisplayControlProvider

        ''' <summary>
        ''' Gets the display control associated with the object provided.
        ''' </summary>
        ''' <returns>The display control</returns>
        ''' <remarks>
        ''' <para>If the display control has not been instanciated, this method instanciates it.</para>
        ''' <para>On the contrary, if the display control has already been instanciated, this method returns the existing display control.</para>
        ''' </remarks>
        ''' <exception cref="InvalidOperationException">This method is not called as a service of <see cref="IDisplayableObject.GetDisplayControl"></see>.</exception>
        Function GetDisplayControl(ByVal obj As IDisplayableObject) As Control


    End Interface

End NameSpace
