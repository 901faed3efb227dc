Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Network.Data.Lon.Lns.Plugin

''' <summary>
''' Starts LonWorks applications, on a LON AX station (BCP) or as an LNS plug-in.
''' </summary>
<PluginStartupType("lonax"), PluginStartupType("lns")>
Public MustInherit Class LonPluginStarter
    Inherits PluginStarter

    ''' <summary>
    ''' Registers the device template folders, connects, then adds the plug-in's DRF folders to the
    ''' catalog.
    ''' </summary>
    Public Overrides Sub Start(parameters As Dictionary(Of String, String))
        For Each templateFolder As String In GetXmlDeviceTemplatesFolders()
            LonXmlDeviceTemplateManager.RegisterTemplateFolder(templateFolder)
        Next

        MyBase.Start(parameters)

        Dim info As PluginInfo = GetPluginInfo()
        If info.FoldersToAddToCatalog.Count > 0 Then
            DrfManager.AddFoldersToCatalog(DrfManager.CatalogSource, info.FoldersToAddToCatalog.ToArray())
        End If
    End Sub

    Protected Overrides Function CreateConnectionContext(parameters As Dictionary(Of String, String)) As ConnectionContext
        If String.Equals(parameters(ApplicationRuntimeManager.StartupTypeParameter), "lns", StringComparison.OrdinalIgnoreCase) Then
            Return ObjectServerCreator.CreateAndOpenLnsObjectServer(parameters)
        End If

        Return ObjectServerCreator.CreateAndOpenLonAXObjectServer(parameters)
    End Function

    Protected MustOverride Function GetPluginInfo() As PluginInfo

    Protected Overridable Function GetXmlDeviceTemplatesFolders() As List(Of String)
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Adds a program id, with the name of its device template, to the devices a plug-in handles.
    ''' </summary>
    Protected Sub AddProgramIdToDevicePlugin(pluginInfo As DevicePluginInfo, programId As String, templateName As String)
        Dim programIdInfo As New ProgramIdInfoPlus(programId)
        programIdInfo.DeviceTemplateName = templateName
        pluginInfo.ProgramIds.Add(programIdInfo)
    End Sub

End Class
