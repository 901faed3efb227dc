Imports Braretix.Gpl.Model.Shapes

Namespace Toolboxes
    ''' <summary>
    ''' Represents an element in a toolbox. It is included in a group (only one group per element).
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ToolboxElement

#Region "Properties"

        ''' <summary>
        ''' Name of this element.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Name As String

        ''' <summary>
        ''' Type of the graphical object of this element.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Type As Type

        ''' <summary>
        ''' The object created from Type when the element was loaded or merged; its runtime type
        ''' picks the image, and its Name is the fallback element name.
        ''' </summary>
        Public Property BaseInstance As IGraphicalObject

        ''' <summary>
        ''' Image of this element.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Image As Drawing.Image

#End Region

    End Class
End Namespace
