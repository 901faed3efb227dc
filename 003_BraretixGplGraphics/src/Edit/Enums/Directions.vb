Namespace Edit.Enums
''' <summary>Information concerning location of point (origin/target point)</summary>
Public Enum Directions
    ''' <summary>Defines link as invalide on negative bandwith yield for example a point case</summary>
    NoValid = 0

    ''' <summary>From top to down orientation</summary>
    NorthSouth = 1

    ''' <summary>From down to top orientation</summary>
    SouthNorth = 2

    ''' <summary>From left to right orientation</summary>
    WestEst = 3

    ''' <summary>From right to left orientation</summary>
    EstWest = 4

    ''' <summary>From top to left orientation</summary>
    NorthWest = 5

    ''' <summary>From top to right orientation</summary>
    NorthEst = 6

    ''' <summary>From bottom to left orientation</summary>
    SouthWest = 7

    ''' <summary>From bottom to right orientation</summary>
    SouthEst = 8

    ''' <summary>From the left to the top orietation </summary>
    WestNorth = 9

    ''' <summary>From the left to the bottom orientation</summary>
    WestSouth = 10

    ''' <summary>From the right to the top orientation</summary>
    EstNorth = 11

    ''' <summary>From the right to the bottom orientation</summary>
    EstSouth = 12
End Enum
End Namespace
