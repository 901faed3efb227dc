' Wraps an assembly file on disk. The constructor reads the file and stores it zip-compressed in
' Data. SetReferenceInfo stamps an XML node with the file's name, UTC write time and size, and
' IsOutOfDate checks the file against such a node, so both must use DateTimeFormat.
Imports Braretix.Shared.Tools.CompressionTools
Imports System.IO
Imports Braretix.Shared.Xml.XmlTools
Imports System.Xml

Public Class ExtensionReference
    Inherits ExtensionReferenceBase

    ''' <summary>
    ''' The escaped slashes are literal, not the culture separator; whole seconds only, which is why
    ''' IsOutOfDate allows one second of slack.
    ''' </summary>
    Public Const DateTimeFormat As String = "yy\/MM\/dd HH:mm:ss"

    Public Sub New(ByVal assemblyLocation As String)
        MyBase.New(assemblyLocation)
        LoadFromAssembly()
    End Sub

    Public Sub LoadFromAssembly()
        Using fileStream As New FileStream(AssemblyLocation, FileMode.Open, FileAccess.Read)
            Using memStream As New MemoryStream()
                CompressStreamToZip(fileStream, memStream)
                Data = memStream.ToArray()
            End Using
        End Using
    End Sub

    Public Sub SetReferenceInfo(ByRef node As XmlNode)
        Dim fileInfo As New FileInfo(AssemblyLocation)
        ' Clears every existing attribute before writing the three new ones.
        node.Attributes.RemoveAll()
        node.Attributes.Append(node.OwnerDocument.CreateAttribute("name")).Value = Name
        node.Attributes.Append(node.OwnerDocument.CreateAttribute("modifiedOn")).Value = fileInfo.LastWriteTimeUtc.ToString(DateTimeFormat)
        node.Attributes.Append(node.OwnerDocument.CreateAttribute("size")).Value = CStr(fileInfo.Length)
    End Sub

    Public Function IsOutOfDate(ByVal nodeToCompare As XmlNode) As Boolean
        If nodeToCompare Is Nothing Then
            Return True
        End If

        Dim fileInfo As New FileInfo(AssemblyLocation)
        ' A missing modifiedOn defaults to one second after the file's time, so it never fails the
        ' time check by itself.
        Dim expectedModifiedOn As String = GetAttributeValue("modifiedOn", nodeToCompare, fileInfo.LastWriteTimeUtc.AddSeconds(1).ToString(DateTimeFormat))
        Dim expectedModifiedOnDate As DateTime = DateTime.ParseExact(expectedModifiedOn.Replace("-", "/").Replace(".", "/"), DateTimeFormat, Nothing)
        ' Only a file newer by over one second counts: node 12:00:03 against file 12:00:05 gives 2
        ' and returns True.
        If fileInfo.LastWriteTimeUtc.Subtract(expectedModifiedOnDate).TotalSeconds > 1 Then
            Return True
        End If

        ' A missing size defaults to 0, so any non-empty file is then out of date.
        If fileInfo.Length <> CLng(GetAttributeValue("size", nodeToCompare, 0)) Then
            Return True
        End If

        Return False
    End Function
End Class
