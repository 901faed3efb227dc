' Starts the REST plugin with its own startup settings and device selection. The constructor
' registers the Lon device template folder and sets up ODM information. CreateStartupInfo creates
' the subclass settings object, which the shadowed StartupInfo casts back so LandingDocumentPath
' can read LandingDocument. SelectDevice shows a single-selection device dialog and returns the
' chosen device or Nothing.
Imports System.IO
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Data
Imports Braretix.Plugin

Namespace Startup
    Public Class GplRestPluginStarter
        Inherits RestPluginStarter
        Implements ISelectDeviceProvider
        Implements ILandingDocumentPathProvider

        Public Sub New()
            ' Resolves to the Templates\Lon folder under the application's startup directory. For
            ' a startup path of <startup>, that is <startup>\Templates\Lon.
            Braretix.Network.Data.Lon.LonXmlDeviceTemplateManager.RegisterTemplateFolder(Path.Combine(Path.Combine(Application.StartupPath, "Templates"), "Lon"))

            GplBacnetPluginStarter.SetOdmInformation()
        End Sub

        Protected Overrides Function CreateStartupInfo() As RestPluginStartupInfo
            Return New GplRestPluginStartupInfo()
        End Function

        ''' <summary>
        ''' Hides the base property with a typed view. DirectCast throws if the base StartupInfo
        ''' holds anything other than a GplRestPluginStartupInfo.
        ''' </summary>
        Protected Shadows ReadOnly Property StartupInfo() As GplRestPluginStartupInfo
            Get
                Return DirectCast(MyBase.StartupInfo, GplRestPluginStartupInfo)
            End Get
        End Property


        Public ReadOnly Property LandingDocumentPath() As String Implements ILandingDocumentPathProvider.LandingDocumentPath
            Get
                Return StartupInfo.LandingDocument
            End Get
        End Property

        Public Function SelectDevice(application As GplApplication) As Braretix.Network.Data.IDevice Implements ISelectDeviceProvider.SelectDevice
            Dim resultDevice As IDevice = Nothing
            Dim OneDeviceSelector As New Utils.SelectDeviceMultiple

            OneDeviceSelector.Application = application
            OneDeviceSelector.AllowMultipleSelection = False

            ' Without a device platform nothing is preselected, and the dialog opens with no
            ' current device.
            If application.DevicePlatform IsNot Nothing Then
                OneDeviceSelector.SelectedDevice = application.DevicePlatform.Device
            End If

            OneDeviceSelector.ShowDialog()
            OneDeviceSelector.Dispose()

            System.Windows.Forms.Application.DoEvents()

            ' Only OK returns a device. Cancel or closing the dialog returns Nothing.
            If OneDeviceSelector.DialogResult = DialogResult.OK Then
                resultDevice = OneDeviceSelector.SelectedDevice
            Else
                resultDevice = Nothing
            End If

            Return resultDevice

        End Function

    End Class

    Public Class GplRestPluginStartupInfo
        Inherits RestPluginStartupInfo

        Public Property LandingDocument As String

    End Class
End Namespace
