' Converts a GPL project to a target measurement system by running XML-defined conversion rules
' over it. Every public overload leads into the four-argument Convert that takes a Project. The
' overloads that take a path load the project from file first. That method attaches a device
' platform built from the project's DeviceModelType and hands the project and the rule XML to Run.
' The rule XML is either an external file or the embedded default. The result is saved only when
' an output name is given, and the Project instance passed in is changed and returned.
Imports System.IO
Imports Infragistics.Documents.Excel
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Conversion.Tools
Imports Braretix.Gpl.Conversion.Gfx.Rules
Imports Braretix.Gpl.Conversion.Rules
Imports Braretix.Gpl.Model

Namespace Gfx
    Public NotInheritable Class ProjectConvertor

        ''' <summary>
        ''' Passing String.Empty for the output name skips saving. String.Empty for the rules file
        ''' makes GetRuleData pick the embedded rule set.
        ''' </summary>
        Public Shared Function Convert(ByVal project As Project, ByVal target As Network.Data.MeasurementSystem) As Project
            Return Convert(project, String.Empty, target, String.Empty)
        End Function

        Public Shared Function Convert(ByVal project As Project, ByVal target As Network.Data.MeasurementSystem, ByVal xmlRulesFile As String) As Project
            Return Convert(project, String.Empty, target, xmlRulesFile)
        End Function

        Public Shared Function Convert(ByVal project As Project, ByVal outputName As String, ByVal target As Network.Data.MeasurementSystem) As Project
            Return ProjectConvertor.Convert(project, outputName, target, String.Empty)
        End Function

        ''' <summary>
        ''' The project is changed in place, and the returned reference is the argument itself
        ''' whether or not it was saved.
        ''' </summary>
        Public Shared Function Convert(ByVal project As Project, ByVal outputName As String, ByVal target As Network.Data.MeasurementSystem, ByVal xmlRulesFile As String) As Project
            Dim deviceModelType As String = String.Empty

            ' A project without the DeviceModelType custom property is looked up below with an
            ' empty model type.
            If project.Properties.CustomProperties("DeviceModelType") IsNot Nothing Then
                deviceModelType = CType(project.Properties.CustomProperties("DeviceModelType").Value, String)
            End If

            Dim devicePlatform As Model.Platforms.Platform = Nothing

            ' Extensions from every DLL in the application folder are registered before the
            ' template managers below are queried.
            Dim manager As New Gpl.UI.GplApplicationExtensionManager(Nothing)
            manager.RegisterExtensionsFromFolder(AppDomain.CurrentDomain.BaseDirectory, "*.dll")

            ' The template managers are tried in a fixed order: IP, then BACnet, then ShortStack.
            ' The first one that knows the model type decides the platform.
            If Model.Platforms.IP.IPDeviceTemplateManager.Instance.GetTemplateForModelType(deviceModelType) IsNot Nothing Then
                ' For Ip device version < 11, the ipdevice didn't loaded when create a project if the model type is an IP device.
                ' for getting these properties and create the IpDevicePlatfrom Need to create a dynamic ipdevice with theses properties
                ' Publicationchannel of the ip format converation need the InstanceCount services for detecting the range of BIBBs
                Dim ipDevice As Network.Data.DynamicDevice = New Network.Data.DynamicDevice()
                Dim service As New Network.Data.Services.Virtuals.VirtualDeviceInformationService(ipDevice, "Virtual", "0", "Virtual", deviceModelType, Nothing)
                ipDevice.AddService(service)
                devicePlatform = New Model.Platforms.IP.IPPlatform(ipDevice, Nothing)
            ElseIf Model.Platforms.Bacnet.BacnetDeviceTemplateManager.Instance.GetTemplateForModelType(deviceModelType) IsNot Nothing Then
                Dim bacnetDevice As Network.Data.Bacnet.BacnetDevice = New Network.Data.Bacnet.BacnetDevice()
                bacnetDevice.SetModelType(deviceModelType)
                ' No BCP server holds this device: a closed connection of its own (as the IP branch's device has) is the one its platform tracks.
                bacnetDevice.AddService(New Network.Data.DynamicDevice())
                devicePlatform = New Model.Platforms.Bacnet.BacnetPlatform(bacnetDevice, Nothing)
            ElseIf Model.Platforms.ShortStack.ShortStackDeviceTemplateManager.Instance.GetTemplateForModelType(deviceModelType) IsNot Nothing Then
                Dim ssDevice As Network.Data.Lon.AX.AXDevice = New Network.Data.Lon.AX.AXDevice(Nothing)
                ssDevice.SetProgramId(New Network.Data.Lon.ProgramIdInfo(deviceModelType))
                devicePlatform = New Model.Platforms.ShortStack.ShortStackPlatform(ssDevice, Nothing)
            End If

            ' When no manager recognises the model type, the project's current platform is left as
            ' it is.
            If devicePlatform IsNot Nothing Then
                project.SetDevicePlatform(devicePlatform)
            End If

            ' The rules run before saving, so the file written holds the converted project.
            Run(project, target, GetRuleData(xmlRulesFile))
            If Not String.IsNullOrEmpty(outputName) Then
                project.SaveToFile(outputName, True)
            End If
            Return project
        End Function

        Public Shared Function Convert(ByVal projectname As String, ByVal target As Network.Data.MeasurementSystem) As Project
            Return ProjectConvertor.Convert(Project.FromFile(projectname), target)
        End Function

        Public Shared Function Convert(ByVal projectname As String, ByVal target As Network.Data.MeasurementSystem, ByVal xmlRulesFile As String) As Project
            Return ProjectConvertor.Convert(Project.FromFile(projectname), target, xmlRulesFile)
        End Function

        Public Shared Function Convert(ByVal projectname As String, ByVal outputName As String, ByVal target As Network.Data.MeasurementSystem) As Project
            Return ProjectConvertor.Convert(Project.FromFile(projectname), outputName, target)
        End Function

        Public Shared Function Convert(ByVal projectname As String, ByVal outputName As String, ByVal target As Network.Data.MeasurementSystem, ByVal xmlRules As String) As Project
            ' Only this overload derives the output file name from the source path, the given name
            ' and the target. The other path-based overloads pass outputName through unchanged.
            outputName = Convertor.GetOutputFileName(projectname, outputName, target)
            Return ProjectConvertor.Convert(Project.FromFile(projectname), outputName, target, xmlRules)
        End Function

        ''' <summary>
        ''' Runs the rules, then switches the project's measurement system. A failure in the switch
        ''' alone is logged at info level and swallowed, so success is still logged. Any failure in
        ''' rule execution is logged as an error and rethrown to the caller.
        ''' </summary>
        Protected Shared Sub Run(ByVal project As Project, ByVal target As Network.Data.MeasurementSystem, ByVal xmlRules As String)
            Try
                ' The context carries a fresh ConversionManager, the project, the target and the
                ' rule XML text, and its RuleManager runs against that same context.
                Dim context As New Rules.ProjectFormatConversionContext(New Conversion.Rules.ConversionManager(), project, target, xmlRules)
                context.RuleManager.Run(context)

                Try
                    project.MeasurementSystem = target
                Catch ex As Exception
                    ' The source system in the message is taken as the opposite of the target: a
                    ' US target logs Metric as the origin, and any other target logs US.
                    Loggers.Logger.Info(String.Format("An error occured while changing the measurement system from {0} to {1} the project '{2}' (type '{3}').", If(target = Network.Data.MeasurementSystem.US, Network.Data.MeasurementSystem.Metric, Network.Data.MeasurementSystem.US), target, project.Name, TypeName(project)), ex)
                End Try
                Loggers.Logger.Info("The project '{0}' is successfully converted to the target measurement system '{1}'.", project.Name, target.ToString())
            Catch ex As Exception
                Loggers.Logger.Error("An error occured while converting the project {0}.", ex)
                Throw
            End Try
        End Sub

        Private Shared Function GetTargetProject(ByVal value As Project) As Project
            Dim retVal As Project = Nothing

            Using stream As New MemoryStream()
                value.SaveToStream(stream, False, False)
                retVal = Project.FromStream(stream)
            End Using

            Return retVal
        End Function

        ''' <summary>
        ''' Returns rule XML text, not a path. An empty or null name yields the embedded
        ''' ConversionRules resource; otherwise the whole file is read, and File.ReadAllText throws
        ''' if the file cannot be read.
        ''' </summary>
        Private Shared Function GetRuleData(ByVal filename As String) As String
            Dim retVal As String

            If String.IsNullOrEmpty(filename) Then
                retVal = My.Resources.ConversionRules
            Else
                retVal = File.ReadAllText(filename)
            End If

            Return retVal
        End Function
    End Class
End Namespace
