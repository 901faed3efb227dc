Imports System.Collections.Generic


Namespace ObjectTree

    ''' <summary>
    ''' Provides a list of available images.
    ''' </summary>
    ''' <remarks>
    ''' <para>Use this control to provide display control with a list of image.</para>
    ''' </remarks>
    ''' <seealso cref="IObjectTreeDisplayControl" />
    Public Interface IImageAttributesProvider

        ''' <summary>Gets a list of available images.</summary>
        ''' <remarks></remarks>
        ReadOnly Property Images() As IEnumerable(Of System.Drawing.Image)


    End Interface

End Namespace
