' Base for pixel runs that write themselves against a color palette.
Imports System.IO

Namespace Configuration.Common
    Public MustInherit Class PixelColorGroup
        Public MustOverride Sub WriteToStream(stream As Stream, palette As List(Of Color))
    End Class
End Namespace
