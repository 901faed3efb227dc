' Maps each side value to a single RegionRectangle, adding nothing to the standard dictionary.
Namespace Edit.Links.Regions
Public Class RegionDictionary
    Inherits Dictionary(Of Braretix.Gpl.Graphics.Edit.Enums.Sides, RegionRectangle)

End Class
End Namespace
