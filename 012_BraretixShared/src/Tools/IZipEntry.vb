' Declares a named archive entry whose content is exposed as a Stream.
Imports System.IO

Namespace Tools

    Public Interface IZipEntry

        ReadOnly Property Name() As String

        ReadOnly Property Stream() As Stream

    End Interface
End Namespace
