Imports Braretix.Gpl.Model.Compilation.IP.NLight
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Compilation.Tasks.IP.NLight

Namespace Model.Platforms.IP.NLight

    ''' <summary>
    ''' Adds nLight to the IP platform: its toolbox, the compilation of its blocks and its resource
    ''' types (devices, profiles, channels and the BACnet objects their features map to).
    ''' </summary>
    Public Class NLightPlatformExtension
        Inherits IPPlatformExtension

        Public Sub New(ByVal platform As IPPlatform)
            MyBase.New(platform)
            DefaultToolboxExtensions.Add(New NLightToolbox())
            Dim compilation = New NLightCompilation()
            compilation.RegisterMethods(Me)
            SupportedResourceTypes.Add(GetType(NLightDeviceResource))
            SupportedResourceTypes.Add(GetType(NLightProfileResource))
            SupportedResourceTypes.Add(GetType(NLightChannelResource))
            For Each feature As NLightFeature In [Enum].GetValues(GetType(NLightFeature))
                Dim resourceType = NLightFeatureHelper.GetFeatureResourceType(feature)
                If resourceType IsNot Nothing AndAlso Not SupportedResourceTypes.Contains(resourceType) Then
                    SupportedResourceTypes.Add(resourceType)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Before a build, the nLight resources are synchronized with the device and the channels'
        ''' bridges checked.
        ''' </summary>
        Public Overrides Sub OnCompilerCreated(compiler As Compilation.IP.IPProjectCodeCompiler)
            compiler.PreBuildTasks.Add(New NLightSynchronizationBuildTask(Platform))
            compiler.PreBuildTasks.Add(New NLightChannelBuildTask(Platform))
        End Sub

        ''' <summary>
        ''' Before a send, the nLight resources are synchronized again.
        ''' </summary>
        Public Overrides Sub AddOutputSenderTasks(sender As Compilation.OutputSender)
            sender.PreSendTasks.Add(New NLightSynchronizationSendTask(Platform))
        End Sub

        ''' <summary>
        ''' The device templates nLight adds, embedded as Braretix.Gpl.NLightDeviceTemplate.xml.
        ''' </summary>
        Public Overrides Function GetDeviceTemplateExtension() As String
            Using templateStream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.NLightDeviceTemplate.xml")
                Dim res() As Byte = New Byte(CInt(templateStream.Length) - 1) {}
                templateStream.Read(res, 0, res.Length)
                Return System.Text.Encoding.UTF8.GetString(res).TrimStart(ChrW(&HFEFF))
            End Using
        End Function

    End Class

End Namespace
