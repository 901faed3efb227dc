Imports System.Drawing
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Shapes


#Region "Global cross project enums"

#Region "Shapes"

  ''' <summary>
  ''' Defines the interface that any graphical object must implement.
  ''' </summary>
  Public Interface IGraphicalObject

    ''' <summary>
    ''' Gets or sets the name of the graphical object.
    ''' </summary>
    ''' <remarks>A graphical object must provide a name.</remarks>
    Property Name() As String

    ''' <summary>
    ''' Gets or sets the location of the top-left of the object relative to the document's top-left.
    ''' </summary>
    ''' <remarks>This value corresponds to the translation from the top-left of the document.</remarks>
    Property Location() As Point

    ''' <summary>
    ''' Gets or sets the bounding rectangle of the object.
    ''' </summary>
    Property Bounds() As Rectangle


    ''' <summary>
    ''' Returns or sets the top
    ''' </summary>
    ''' <value>a Integer</value>
    ''' <returns>Returns the top</returns>
    Property Top() As Integer

    ''' <summary>
    ''' Returns or sets the left
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Returns the left</returns>
    Property Left() As Integer

    ''' <summary>
    ''' Returns or Set the width
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>width</returns>
    Property Width() As Integer

  End Interface

  Public Delegate Function AddShapeCallback(ByVal document As IDrawingDocument, ByVal sourceShape As Shape, ByVal clonedShape As Shape) As Boolean

  ''' <summary>
  ''' BackColorStyle, CornerStyle and DashStyle number from 0, so unset values are Solid, Round and
  ''' Solid.
  ''' </summary>
  Public Enum BackColorStyle
    Solid
    Gradient
  End Enum

  Public Enum CornerStyle
    Round
    Square
  End Enum

  ''' <summary>
  ''' This is a separate type from System.Drawing.Drawing2D.DashStyle; code importing that namespace
  ''' must qualify the name.
  ''' </summary>
  Public Enum DashStyle
    Solid
    Dash
    Dot
    DashDot
    DashDotDot
  End Enum


  ''' <summary>
  ''' Determine the type of help to link
  ''' </summary>
  Public Enum HelpPlatformType
    ''' <summary>
    ''' Uses the XML Mapping document to point to the help file
    ''' </summary>
    UseXmlMapping = 0
    ''' <summary>
    ''' Open the compiled HTML file
    ''' </summary>
    CompiledHtml
    ''' <summary>
    ''' Open HTML file
    ''' </summary>
    HtmlFile
  End Enum

  ''' <summary>
  ''' The values are implicit: FromRootToEndPoint = 0 and FromEndPointToRoot = 1.
  ''' </summary>
  Public Enum LinkDepthDirection

    ''' <summary>
    ''' Indicates that the direction is from the deepest point in the link to the shallowest one.
    ''' </summary>
    FromRootToEndPoint

    ''' <summary>
    ''' Indicates that the direction is from the shallowest point in the link to the deepest one.
    ''' </summary>
    FromEndPointToRoot

  End Enum

  ''' <summary>
  ''' And and Or are Visual Basic keywords, hence the brackets; the values are And = 0 and Or = 1.
  ''' </summary>
  Public Enum PlatformRequirementGroupType
    [And]
    [Or]
  End Enum

#End Region

#End Region
End Namespace
