Namespace Edit.Enums
#If False Then ' a second MouseInShape: MouseInShape.vb is the one the callers' names and values fit
    ''' <summary>
    ''' Binary code can be used to combine Value. Used in shape to detect if mouse is inside its region or not.
    ''' </summary>
    <Flags()> Public Enum MouseInShape As Integer
        ''' <summary>
        ''' Flags values: the named bits from 1 to 32768 use all sixteen low bits, so a new single
        ''' flag must start at 65536.
        ''' </summary>
        OutSide = 0 'Pas dans une forme
        Top = 1 'dans l'arête du haut (ou partie supérieur)
        Bottom = 2 'dans l'arête du bas (ou partie inférieur)
        Left = 4 'dans l'arête de gauche (ou partie gauche)
        Right = 8 'dans l'arête de droite (ou partie droite)
        InSide = 16 'à l'interieur de la forme
        TopLeft = Top Or Left
        TopRight = Top Or Right
        BottomLeft = Bottom Or Left
        BottomRight = Bottom Or Right
        ''' <summary>
        ''' Corners works out to 1 Or 4 Or 1 Or 8 Or 2 Or 4 Or 2 Or 8 = 15. That is the same value
        ''' as CanResize and CanResizeAll, so And tests cannot tell these three apart.
        ''' </summary>
        Corners = TopLeft Or TopRight Or BottomLeft Or BottomRight
        InArea = 32 '(dans la zone d'action de la forme (pour afficher les ports cachés))
        OutsidePort = 64 'le point n'est pas sur le port
        CanMove = 128
        OutSideNoResize = 256
        MoveNoResize = 512 ' if the form does not want to be resized
        IsBlock = 16384
        IsArc = 32768   '16384 * 2

        Displacing = 4096
        FlipVertical = 8192  'if shape can flip vertical
        FlipHorizontal = 1024  'if shape can flip horizontal
        Rotate = 2048 'if shape can be rotated
        CanResize = Top Or Bottom Or Left Or Right
        CanResizeAll = Corners Or CanResize
        OnlyMove = Displacing Or InSide
        ''' <summary>
        ''' OutSide is 0, so this equals OutsidePort (64).
        ''' </summary>
        OutsideRegion = OutSide Or OutsidePort
        ''' <summary>
        ''' 4096 Or 16 Or 128 = 4240.
        ''' </summary>
        Mouvable = Displacing Or InSide Or CanMove
    End Enum
#End If
    Public Enum HotKeys
        Cancel
        Delete
    End Enum

    Public Enum ModeSelectRegion
        Included
        Intersects
    End Enum
    ''' <summary>
    ''' Values are powers of two so modes can be combined with Or and tested with And.
    ''' </summary>
    Public Enum AddMode
        ''' <summary>
        ''' For add a shadow arond the shape
        ''' </summary>
        ''' <remarks></remarks>
        Shadow = 1
        ''' <summary>
        ''' For do not add a shadow arond the shape
        ''' <para>Can be use when you do not want a shadow even if shadow is set</para></summary>
        ''' <remarks></remarks>
        AntiShadow = 2
        Selected = 4
        ''' <summary>
        ''' For print in high resolution
        ''' </summary>
        ''' <remarks></remarks>
        HighResolution = 8
        LineStyle = 16
        ''' <summary>
        ''' For HMI draw
        ''' </summary>
        ''' <remarks></remarks>
        Draw = 32
    End Enum
    Public Enum AddModeZoom
        TopLeft = 0
        CenterZoom = 1
        PointedLocation = 2
    End Enum
    Public Enum AddModeClearType
        EmptyRectangle = 0
        Transparent = 1
        Rectangle = 2
    End Enum
    Public Enum VisibleArrowContol
        Move = 1
        Size = 2
        Selected = 4
        Sizable = 8
    End Enum

#If False Then ' a second Locations: Locations.vb is the one used
    ''' <summary>
    ''' If you want to add parameter value in Enum Value, you must use a power of 2 because of Flags usage
    ''' <para>then you can test if flag is set by using And Or ...</para>
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()> Public Enum Locations As Int32
        ''' <summary>
        ''' None is 0, so "value And None" is always 0; test for None with equality instead.
        ''' </summary>
        None = 0
        Page = 1
        WorkSpace = 2
        GragPoint = 4
    End Enum
#End If

    Public Enum ArrowStates
        MoveAllPoints
        LinkPointSelected
    End Enum

    ''' <summary>
    ''' Pour les imprimantes
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Paper
        Ver = 0
        Hor = 1
    End Enum

End Namespace
