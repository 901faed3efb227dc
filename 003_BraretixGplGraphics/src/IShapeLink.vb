Imports System.Drawing.Design
Imports Braretix.Gpl.Graphics.Edit.Enums
Imports System.Drawing.Drawing2D

''' <summary>Overview of the link on shape type</summary>
Public Interface IShapeLink
    ''' <summary>Gets input region</summary>
    ''' <value><c>RegionCollection</c> object that represents the input part</value>
    ReadOnly Property InputRegions As Edit.Links.Regions.RegionCollection

    ''' <summary>Gets output region</summary>
    ''' <value><c>RegionCollection</c> object that represents the output part</value>
    ReadOnly Property OutputRegions As Edit.Links.Regions.RegionCollection

    ''' <summary>Gets the link region</summary>
    ''' <param name="index"><c>Sides</c> where index is the index of link sides</param>
    ''' <value>The region type.</value>
    ''' <remarks>Represents the link region.
    ''' <example>This sample shows how to access to link region.
    ''' <code>
    ''' Private RegionCollection As Edit.Links.Regions.RegionCollection
    ''' RegionCollection = LikeShape.Regions(Index)
    ''' </code>
    ''' </example>
    ''' </remarks>
    Default ReadOnly Property Regions(ByVal index As Edit.Enums.Sides) As Edit.Links.Regions.RegionCollection

    ''' <summary><c>Region</c> save</summary>
    ''' <value>The current <c>Region</c> value</value>
    Property BackedUpRegion As Region

    ''' <summary>Master selection </summary>
    ''' <value>Boolean value.</value>
    Property SelectedMaster As Boolean

    ''' <summary>
    ''' Region and GraphicsPath hold GDI+ handles and implement IDisposable; this interface does not
    ''' say whether the caller or the implementer disposes the returned objects.
    ''' </summary>
    ReadOnly Property SelectHandleRegion As Region
    ''' <summary>
    ''' The handle path and the handle region are separate members; nothing here requires them to
    ''' describe the same area.
    ''' </summary>
    ReadOnly Property SelectHandlePath As GraphicsPath
    ''' <summary>
    ''' Read-only like the handle members, so callers cannot replace the contour path through this
    ''' interface.
    ''' </summary>
    ReadOnly Property SelectContourPath As GraphicsPath

    ''' <summary>Checks if the point is visible</summary>
    ''' <param name="location">Location point of the handle</param>
    ''' <returns>True if the point is visible in handle otherwise, False</returns>
    Function IsVisibleInHandleRegion(location As Point) As Boolean

    ''' <summary>Checks if it was visible at that moment</summary>
    ''' <param name="value">The point to test</param>
    ''' <returns>
    ''' <c>true</c> if the specified value was visible; otherwise, <c>false</c>.
    ''' </returns>
    Function WasVisible(value As Point) As Boolean

    ''' <summary>Check if the rectangle was visible at that moment</summary>
    ''' <param name="rect">The rectangle to test</param>
    ''' <returns>
    ''' <c>true</c> if the specified rectangle was visible; otherwise, <c>false</c>.
    ''' </returns>
    Function WasVisible(rect As Rectangle) As Boolean

End Interface
