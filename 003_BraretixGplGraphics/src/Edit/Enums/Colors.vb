Namespace Edit.Enums
''' <summary>Colors used by the graphic editor</summary>
Public Enum Colors
    ''' <summary>Shape background</summary>
    ShapeBack = 0
    ''' <summary>Shape foreground</summary>
    ShapeFore = 1
    ''' <summary>Selected shape</summary>
    ShapeSelect = 2
    ''' <summary>Master selected shape</summary>
    ShapeSelectMaster = 3
    ''' <summary>Shape field background</summary>
    ShapeFieldBack = 4
    ''' <summary>Shape handle</summary>
    ShapeHandle = 5
    ''' <summary>Master shape handle</summary>
    ShapeMasterHandle = 6
    ''' <summary>Shape border</summary>
    ShapeBord = 7
    ''' <summary>Link background</summary>
    LinkBack = 8
    ''' <summary>Link border</summary>
    LinkBorde = 9
    ''' <summary>Selected link</summary>
    LinkSelect = 10
    ''' <summary>Grid background</summary>
    GridBack = 11
    ''' <summary>Grid foreground</summary>
    GridFore = 12
    ''' <summary>Mouse selection</summary>
    MouseSelect = 13
    ''' <summary>Port background</summary>
    PortBack = 14
    ''' <summary>Port background at run time</summary>
    PortBackRunTime = 15
    ''' <summary>Port field background</summary>
    PortFieldBack = 16
    ''' <summary>Port field border</summary>
    PortFieldBorde = 17
    ''' <summary>Thumbnail background</summary>
    ThumbnailBack = 18
    ''' <summary>Thumbnail editor region</summary>
    ThumbnailFore = 19
    ''' <summary>Thumbnail editor region border</summary>
    ThumbnailForeBorde = 20
    ''' <summary>Broken link</summary>
    BrokenLink = 21
    ''' <summary>Text</summary>
    Text = 22
    ''' <summary>Shadow</summary>
    Shadow = 23
    ''' <summary>Area out of page</summary>
    OutOfPage = 24
    ''' <summary>Link being created</summary>
    CreatingLink = 25
    PortSelect = 26
    PortSelectBord = 27
End Enum
End Namespace
