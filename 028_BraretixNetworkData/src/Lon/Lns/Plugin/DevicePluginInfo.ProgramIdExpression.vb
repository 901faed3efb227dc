Imports System.IO

Namespace Lon.Lns.Plugin

    Partial Public Class DevicePluginInfo

        ''' <summary>
        ''' A program id expression: a regular expression over the 16 hexadecimal digits of a
        ''' program id (a ProgramIdFileParser pattern), e.g. "^90000C50" for the devices of one
        ''' manufacturer and device class. Empty when the plug-in lists its program ids one by one.
        ''' </summary>
        Public Property ProgramIdExpression As String

        ''' <summary>
        ''' Adds to ProgramIds the program id of every XIF file in the LNS import directory (and its
        ''' subdirectories) that matches ProgramIdExpression; an id already listed is not added
        ''' again. The device template takes the XIF file's name.
        ''' </summary>
        Public Sub LoadProgramIdByExpression()
            If String.IsNullOrEmpty(ProgramIdExpression) Then Return
            Dim importDirectory As String = LnsNetwork.GetLNSImportDirectory()
            If Not Directory.Exists(importDirectory) Then Return

            Dim parser As New ProgramIdFileParser(importDirectory, ProgramIdExpression, "*.xif", SearchOption.AllDirectories)
            For Each xifFile As String In parser.GetMatchingFiles()
                Dim programId As New ProgramIdInfoPlus(ProgramIdFileParser.GetProgramIdFromFile(xifFile).ProgramId)
                If ProgramIds.Any(Function(listed) listed.Equals(programId)) Then Continue For
                programId.DeviceTemplateName = Path.GetFileNameWithoutExtension(xifFile)
                ProgramIds.Add(programId)
            Next
        End Sub

    End Class

End Namespace
