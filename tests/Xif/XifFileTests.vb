' Builds XIF files in memory from network-variable definition texts, then writes them to text, to
' a file or to XML and reads them back. The tests check names, indices, types, directions, object
' links, array expansion, the no-objects line and the header line values. Reading is done either
' from a path or from the definition text, and the text written again is compared with what was
' written first.
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon.Xif

''' <summary>XIF files (028 Lon/Xif): the text written by XifFile is read back with its network variables.</summary>
Public Class XifFileTests

    <Fact>
    Public Sub WrittenXifIsReadBackWithItsNetworkVariables()
        Dim source As New XifFile()
        source.Name = "device.xif"
        source.GuidelinesVersion = New Version(3, 4)
        source.ProgramId = New Lon.ProgramIdInfo("9FFFFF0500000401")
        source.LonMarkObjects.Add(New LonMarkObject(source, 0, 0) With {.Name = "NodeObject"})
        ' Each definition has four lines: a line with the name and numbers, a line of flags, a
        ' quoted self-documentation line, and a type line. "@0|1" links the variable to object 0
        ' as member 1.
        source.NetworkVariables.Add(New NetworkVariable(source, "nviRequest 0 0 0 0" & vbLf & "0 1 63 0 0 1 0 1 0 1 0 0 0" & vbLf & """@0|1" & vbLf & "92 * 1"))
        ' Its flags differ from nviRequest's only in the fourth number, 1 instead of 0, and it is
        ' asserted as an output while nviRequest is an input. After ";" comes its
        ' self-documentation text, "status".
        source.NetworkVariables.Add(New NetworkVariable(source, "nvoStatus 1 0 0 0" & vbLf & "0 1 63 1 0 1 0 1 0 1 0 0 0" & vbLf & """@0|2;status" & vbLf & "93 * 1"))
        ' Its documentation line has no "@", so it belongs to no object. Its fifth flag is 2 where
        ' the other two have 0, and it alone is asserted Unacknowledged.
        source.NetworkVariables.Add(New NetworkVariable(source, "nvoFree 2 0 0 0" & vbLf & "0 1 63 1 2 1 0 1 0 1 0 0 0" & vbLf & """" & vbLf & "105 * 1"))

        Using folder As New TempFolder()
            Dim path As String = IO.Path.Combine(folder.Path, "device.xif")
            source.Save(path, "xif")
            Dim read As New XifFile(path)

            Assert.Equal("9FFFFF0500000401", read.ProgramId.ToString())
            Assert.Equal(New String() {"nviRequest", "nvoStatus", "nvoFree"}, read.NetworkVariables.Select(Function(nv) nv.Name).ToArray())
            Assert.Equal(New Integer() {0, 1, 2}, read.NetworkVariables.Select(Function(nv) nv.Index).ToArray())
            ' The type index is the first number of each definition's last line: 92, 93 and 105.
            Assert.Equal(New Integer() {92, 93, 105}, read.NetworkVariables.Select(Function(nv) nv.TypeIndex).ToArray())
            Assert.Equal(NetworkVariableDirection.Input, read.NetworkVariables(0).Direction)
            Assert.Equal(NetworkVariableDirection.Output, read.NetworkVariables(1).Direction)
            Assert.Equal(VariableServiceType.Unacknowledged, read.NetworkVariables(2).ServiceType)
            Assert.Equal(2, read.NetworkVariables(1).LonMarkMemberNumber)
            Assert.Equal("status", read.NetworkVariables(1).SelfDocumentation)
            ' The object's members are linked to it; a variable without "@" belongs to no object.
            Assert.Equal(2, read.LonMarkObjects(0).NetworkVariables.Count)
            Assert.Equal(-1, read.NetworkVariables(2).LonMarkObjectNumber)
            ' Written a second time, the text is the same but for the time it was written at.
            Dim untimed = Function(xif As String) Text.RegularExpressions.Regex.Replace(xif, "\d\d:\d\d:\d\d", "")
            ' The text saved to the file must match the definition produced again from what was
            ' read.
            Assert.Equal(untimed(File.ReadAllText(path)), untimed(read.GetXifDefinition()))
        End Using
    End Sub

    <Fact>
    Public Sub ArrayDeclarationIsReadAsMembersAndWrittenOnce()
        Dim source As New XifFile()
        source.Name = "array.xif"
        source.GuidelinesVersion = New Version(3, 4)
        source.ProgramId = New Lon.ProgramIdInfo("9FFFFF0500000402")
        source.LonMarkObjects.Add(New LonMarkObject(source, 0, 0) With {.Name = "NodeObject"})
        ' The declaration's last number, 2, makes it an array: it is read as two members named
        ' with [0] and [1], with indices 3 and 4 counting on from the declared index 3.
        source.NetworkVariables.Add(New NetworkVariable(source, "nviLevel 3 0 0 2" & vbLf & "0 1 63 0 0 1 0 1 0 1 0 0 0" & vbLf & """@0|4" & vbLf & "81 * 1"))

        ' Reads the file back from the definition text instead of from a file path.
        Dim read As New XifFile(source.GetXifDefinition(), True)

        Assert.Equal(New String() {"nviLevel[0]", "nviLevel[1]"}, read.NetworkVariables.Select(Function(nv) nv.Name).ToArray())
        Assert.Equal(New Integer() {3, 4}, read.NetworkVariables.Select(Function(nv) nv.Index).ToArray())
        ' The two members are written back as the one original declaration line, not as two lines.
        Assert.Equal(1, System.Text.RegularExpressions.Regex.Matches(read.GetXifDefinition(), "VAR nviLevel 3 0 0 2").Count)
    End Sub

    <Fact>
    Public Sub XifWithoutObjectsIsWrittenWithTheNoObjectsLineAndReadBack()
        Dim source As New XifFile()
        source.Name = "plain.xif"
        source.ProgramId = New Lon.ProgramIdInfo("9FFFFF0500000403")
        ' No objects and no guidelines version are set, so the header is followed straight by the
        ' variables.
        source.NetworkVariables.Add(New NetworkVariable(source, "nvoFree 0 0 0 0" & vbLf & "0 1 63 1 2 1 0 1 0 1 0 0 0" & vbLf & """" & vbLf & "105 * 1"))

        Dim xif As String = source.GetXifDefinition()
        ' The header's "*" line is followed by the "*" line that stands for no objects.
        Assert.Contains("*" & Environment.NewLine & "*" & Environment.NewLine & "VAR nvoFree", xif)
        Dim read As New XifFile(xif, True)

        ' The "*" line that stands for no objects is read back as an empty object list.
        Assert.Empty(read.LonMarkObjects)
        Assert.Equal(New String() {"nvoFree"}, read.NetworkVariables.Select(Function(nv) nv.Name).ToArray())
        Assert.Equal(105, read.NetworkVariables(0).TypeIndex)
    End Sub

    <Fact>
    Public Sub HeaderLinesWrittenToXmlAreReadBack()
        ' As the firmware XML holds them: without the lines the file gives itself, with the constant blank and end lines.
        Dim source As New XifFile()
        ' The lines the file itself supplies are marked unavailable, so only the remaining header
        ' lines go into the XML.
        source.HeaderLines.SetLinesAvailabilities(New Integer() {XifHeadLine.CopyrightInfo, XifHeadLine.ProgramID, XifHeadLine.OptionalCopyrightInfo, XifHeadLine.FileDescription}, False)
        source.HeaderLines(XifHeadLine.DeviceGeneral).Value(DeviceGeneralParameters.NonEcsDomainNumber) = 1
        Dim text As New StringWriter()
        ' Disposing the writer flushes the XML into the StringWriter before its text is loaded.
        Using writer As New System.Xml.XmlTextWriter(text)
            writer.WriteStartElement("Firmware")
            source.HeaderLines.WriteXml(writer, "Lines", "Line")
            writer.WriteEndElement()
        End Using
        Dim document As New System.Xml.XmlDocument()
        document.LoadXml(text.ToString())

        Dim read As New XifFile()
        ' A fresh file reads the lines from the same element names that were used for writing.
        read.HeaderLines.ReadXml(document.DocumentElement, "Lines", "Line")

        Assert.Equal(1, CInt(read.HeaderLines(XifHeadLine.DeviceGeneral).Value(DeviceGeneralParameters.NonEcsDomainNumber)))
    End Sub

    <Fact>
    Public Sub HeaderLinesWithTheCopyrightLineAreWrittenToXmlAndReadBack()
        Dim source As New XifFile()
        source.ProgramId = New Lon.ProgramIdInfo("9FFFFF0500000404")
        source.HeaderLines(XifHeadLine.DeviceGeneral).Value(DeviceGeneralParameters.NonEcsDomainNumber) = 1
        Dim text As New StringWriter()
        Using writer As New System.Xml.XmlTextWriter(text)
            writer.WriteStartElement("Firmware")
            source.HeaderLines.WriteXml(writer, "Lines", "Line")
            writer.WriteEndElement()
        End Using
        Dim document As New System.Xml.XmlDocument()
        document.LoadXml(text.ToString())

        Dim read As New XifFile()
        read.HeaderLines.ReadXml(document.DocumentElement, "Lines", "Line")

        Assert.Contains("Copyright Braretix Controls, Inc. " & Date.Now.Year, text.ToString())
        Assert.Equal(1, CInt(read.HeaderLines(XifHeadLine.DeviceGeneral).Value(DeviceGeneralParameters.NonEcsDomainNumber)))
    End Sub

    <Fact>
    Public Sub HeaderLinesAreCopiedToAnotherXifFile()
        Dim source As New XifFile()
        source.ProgramId = New Lon.ProgramIdInfo("9FFFFF0500000405")
        source.HeaderLines(XifHeadLine.DeviceGeneral).Value(DeviceGeneralParameters.NonEcsDomainNumber) = 1

        Dim copy As New XifFile()
        ' Copy brings over both the program ID line, which was derived from ProgramId, and the
        ' value that was set by hand.
        copy.HeaderLines.Copy(source.HeaderLines)

        Assert.Equal(source.HeaderLines(XifHeadLine.ProgramID).GetLine(), copy.HeaderLines(XifHeadLine.ProgramID).GetLine())
        Assert.Equal(1, CInt(copy.HeaderLines(XifHeadLine.DeviceGeneral).Value(DeviceGeneralParameters.NonEcsDomainNumber)))
    End Sub

End Class
