
'''<summary>
'''  Une classe de ressource fortement typée destinée, entre autres, à la consultation des chaînes localisées.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Public Class OdmInfo
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
    Friend Sub New()
        MyBase.New
    End Sub
    
    '''<summary>
    '''  Retourne l'instance ResourceManager mise en cache utilisée par cette classe.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Braretix.Gpl.Info.OdmInfo", GetType(OdmInfo).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '''<summary>
    '''  Remplace la propriété CurrentUICulture du thread actuel pour toutes
    '''  les recherches de ressources à l'aide de cette classe de ressource fortement typée.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    Public Shared ReadOnly Property ActiveXLauncherName() As String
        Get
            Return ResourceManager.GetString("ActiveXLauncherName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BacnetModelTypes() As String
        Get
            Return ResourceManager.GetString("BacnetModelTypes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property BacnetVendorId() As String
        Get
            Return ResourceManager.GetString("BacnetVendorId", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CodeSnippetName() As String
        Get
            Return ResourceManager.GetString("CodeSnippetName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CodeSnippetOpenExtensions() As String
        Get
            Return ResourceManager.GetString("CodeSnippetOpenExtensions", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CodeSnippetSaveExtensions() As String
        Get
            Return ResourceManager.GetString("CodeSnippetSaveExtensions", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CompanyCodeLibraryName() As String
        Get
            Return ResourceManager.GetString("CompanyCodeLibraryName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property CompanyLogo() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("CompanyLogo", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property CompanyName() As String
        Get
            Return ResourceManager.GetString("CompanyName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ComSensorModelName() As String
        Get
            Return ResourceManager.GetString("ComSensorModelName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ComSensorModelType() As String
        Get
            Return ResourceManager.GetString("ComSensorModelType", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ComSensorName() As String
        Get
            Return ResourceManager.GetString("ComSensorName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConnectToServerHelpFileName() As String
        Get
            Return ResourceManager.GetString("ConnectToServerHelpFileName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConstantEnum1to31TypeIndex() As String
        Get
            Return ResourceManager.GetString("ConstantEnum1to31TypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Constantnum15to21TypeIndex() As String
        Get
            Return ResourceManager.GetString("Constantnum15to21TypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConstantNum1to7TypeIndex() As String
        Get
            Return ResourceManager.GetString("ConstantNum1to7TypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConstantNum22to28TypeIndex() As String
        Get
            Return ResourceManager.GetString("ConstantNum22to28TypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ConstantNum8to14TypeIndex() As String
        Get
            Return ResourceManager.GetString("ConstantNum8to14TypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property DamperResponseTypeIndex() As String
        Get
            Return ResourceManager.GetString("DamperResponseTypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property DeviceCommandName() As String
        Get
            Return ResourceManager.GetString("DeviceCommandName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property DrfFolders() As String
        Get
            Return ResourceManager.GetString("DrfFolders", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecb103Name() As String
        Get
            Return ResourceManager.GetString("Ecb103Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecb203Name() As String
        Get
            Return ResourceManager.GetString("Ecb203Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecb300BaacName() As String
        Get
            Return ResourceManager.GetString("Ecb300BaacName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecb400BaacName() As String
        Get
            Return ResourceManager.GetString("Ecb400BaacName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecb400BascName() As String
        Get
            Return ResourceManager.GetString("Ecb400BascName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecb403BaacName() As String
        Get
            Return ResourceManager.GetString("Ecb403BaacName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecb403BascName() As String
        Get
            Return ResourceManager.GetString("Ecb403BascName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecb600BaacName() As String
        Get
            Return ResourceManager.GetString("Ecb600BaacName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecb600BascName() As String
        Get
            Return ResourceManager.GetString("Ecb600BascName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbPtu107Name() As String
        Get
            Return ResourceManager.GetString("EcbPtu107Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbPtu207Name() As String
        Get
            Return ResourceManager.GetString("EcbPtu207Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbPtu208Name() As String
        Get
            Return ResourceManager.GetString("EcbPtu208Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbPtu307Name() As String
        Get
            Return ResourceManager.GetString("EcbPtu307Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbPtu308Name() As String
        Get
            Return ResourceManager.GetString("EcbPtu308Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbVavName() As String
        Get
            Return ResourceManager.GetString("EcbVavName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbVavnName() As String
        Get
            Return ResourceManager.GetString("EcbVavnName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbVavsName() As String
        Get
            Return ResourceManager.GetString("EcbVavsName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbVavsOName() As String
        Get
            Return ResourceManager.GetString("EcbVavsOName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbVavSv2Name() As String
        Get
            Return ResourceManager.GetString("EcbVavSv2Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcbVvtsName() As String
        Get
            Return ResourceManager.GetString("EcbVvtsName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl103Name() As String
        Get
            Return ResourceManager.GetString("Ecl103Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl103Pid() As String
        Get
            Return ResourceManager.GetString("Ecl103Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl103TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl103TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203Name() As String
        Get
            Return ResourceManager.GetString("Ecl203Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203Pid() As String
        Get
            Return ResourceManager.GetString("Ecl203Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203RTUName() As String
        Get
            Return ResourceManager.GetString("Ecl203RTUName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203RTUPid() As String
        Get
            Return ResourceManager.GetString("Ecl203RTUPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203RTUTemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl203RTUTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl203TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203UHName() As String
        Get
            Return ResourceManager.GetString("Ecl203UHName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203UHPid() As String
        Get
            Return ResourceManager.GetString("Ecl203UHPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203UHTemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl203UHTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203WUName() As String
        Get
            Return ResourceManager.GetString("Ecl203WUName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203WUPid() As String
        Get
            Return ResourceManager.GetString("Ecl203WUPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl203WUTemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl203WUTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl300Name() As String
        Get
            Return ResourceManager.GetString("Ecl300Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl300Pid() As String
        Get
            Return ResourceManager.GetString("Ecl300Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl300TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl300TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl300WUName() As String
        Get
            Return ResourceManager.GetString("Ecl300WUName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl300WUPid() As String
        Get
            Return ResourceManager.GetString("Ecl300WUPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl300WUTemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl300WUTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl400AHUName() As String
        Get
            Return ResourceManager.GetString("Ecl400AHUName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl400AHUPid() As String
        Get
            Return ResourceManager.GetString("Ecl400AHUPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl400AHUTemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl400AHUTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl400Name() As String
        Get
            Return ResourceManager.GetString("Ecl400Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl400Pid() As String
        Get
            Return ResourceManager.GetString("Ecl400Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl400TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl400TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl403Name() As String
        Get
            Return ResourceManager.GetString("Ecl403Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl403Pid() As String
        Get
            Return ResourceManager.GetString("Ecl403Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl403TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl403TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600AHUName() As String
        Get
            Return ResourceManager.GetString("Ecl600AHUName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600AHUPid() As String
        Get
            Return ResourceManager.GetString("Ecl600AHUPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600AHUTemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl600AHUTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600AHUV2Name() As String
        Get
            Return ResourceManager.GetString("Ecl600AHUV2Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600AHUV2Pid() As String
        Get
            Return ResourceManager.GetString("Ecl600AHUV2Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600AHUV2TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl600AHUV2TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600Name() As String
        Get
            Return ResourceManager.GetString("Ecl600Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600Pid() As String
        Get
            Return ResourceManager.GetString("Ecl600Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl600TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600V2Name() As String
        Get
            Return ResourceManager.GetString("Ecl600V2Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600V2Pid() As String
        Get
            Return ResourceManager.GetString("Ecl600V2Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecl600V2TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecl600V2TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu107Name() As String
        Get
            Return ResourceManager.GetString("EclPtu107Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu107Pid() As String
        Get
            Return ResourceManager.GetString("EclPtu107Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu107TemplateName() As String
        Get
            Return ResourceManager.GetString("EclPtu107TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu207Name() As String
        Get
            Return ResourceManager.GetString("EclPtu207Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu207Pid() As String
        Get
            Return ResourceManager.GetString("EclPtu207Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu207TemplateName() As String
        Get
            Return ResourceManager.GetString("EclPtu207TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu208Name() As String
        Get
            Return ResourceManager.GetString("EclPtu208Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu208Pid() As String
        Get
            Return ResourceManager.GetString("EclPtu208Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu208TemplateName() As String
        Get
            Return ResourceManager.GetString("EclPtu208TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu307Name() As String
        Get
            Return ResourceManager.GetString("EclPtu307Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu307Pid() As String
        Get
            Return ResourceManager.GetString("EclPtu307Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu307TemplateName() As String
        Get
            Return ResourceManager.GetString("EclPtu307TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu308Name() As String
        Get
            Return ResourceManager.GetString("EclPtu308Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu308Pid() As String
        Get
            Return ResourceManager.GetString("EclPtu308Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclPtu308TemplateName() As String
        Get
            Return ResourceManager.GetString("EclPtu308TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavIRCName() As String
        Get
            Return ResourceManager.GetString("EclVavIRCName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavIRCPid() As String
        Get
            Return ResourceManager.GetString("EclVavIRCPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavIRCTemplateName() As String
        Get
            Return ResourceManager.GetString("EclVavIRCTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavName() As String
        Get
            Return ResourceManager.GetString("EclVavName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavNName() As String
        Get
            Return ResourceManager.GetString("EclVavNName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavNPid() As String
        Get
            Return ResourceManager.GetString("EclVavNPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavNTemplateName() As String
        Get
            Return ResourceManager.GetString("EclVavNTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavPid() As String
        Get
            Return ResourceManager.GetString("EclVavPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavSName() As String
        Get
            Return ResourceManager.GetString("EclVavSName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavSOName() As String
        Get
            Return ResourceManager.GetString("EclVavSOName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavSOPid() As String
        Get
            Return ResourceManager.GetString("EclVavSOPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavSOTemplateName() As String
        Get
            Return ResourceManager.GetString("EclVavSOTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavSPid() As String
        Get
            Return ResourceManager.GetString("EclVavSPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavSTemplateName() As String
        Get
            Return ResourceManager.GetString("EclVavSTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavSV2Name() As String
        Get
            Return ResourceManager.GetString("EclVavSV2Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavSV2Pid() As String
        Get
            Return ResourceManager.GetString("EclVavSV2Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavSV2TemplateName() As String
        Get
            Return ResourceManager.GetString("EclVavSV2TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVavTemplateName() As String
        Get
            Return ResourceManager.GetString("EclVavTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVvtsName() As String
        Get
            Return ResourceManager.GetString("EclVvtsName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVvtsPid() As String
        Get
            Return ResourceManager.GetString("EclVvtsPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EclVvtsTemplateName() As String
        Get
            Return ResourceManager.GetString("EclVvtsTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp103Pid() As String
        Get
            Return ResourceManager.GetString("Ecp103Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp103TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecp103TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp203Pid() As String
        Get
            Return ResourceManager.GetString("Ecp203Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp203TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecp203TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp300Pid() As String
        Get
            Return ResourceManager.GetString("Ecp300Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp300TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecp300TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp400Pid() As String
        Get
            Return ResourceManager.GetString("Ecp400Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp400TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecp400TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp403Pid() As String
        Get
            Return ResourceManager.GetString("Ecp403Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp403TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecp403TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp500Pid() As String
        Get
            Return ResourceManager.GetString("Ecp500Pid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecp500TemplateName() As String
        Get
            Return ResourceManager.GetString("Ecp500TemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcpPTUAPid() As String
        Get
            Return ResourceManager.GetString("EcpPTUAPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcpPTUATemplateName() As String
        Get
            Return ResourceManager.GetString("EcpPTUATemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcpPTUPid() As String
        Get
            Return ResourceManager.GetString("EcpPTUPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcpPTUTemplateName() As String
        Get
            Return ResourceManager.GetString("EcpPTUTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcpVAVPid() As String
        Get
            Return ResourceManager.GetString("EcpVAVPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcpVAVSPid() As String
        Get
            Return ResourceManager.GetString("EcpVAVSPid", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcpVAVSTemplateName() As String
        Get
            Return ResourceManager.GetString("EcpVAVSTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property EcpVAVTemplateName() As String
        Get
            Return ResourceManager.GetString("EcpVAVTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartAirTCHName() As String
        Get
            Return ResourceManager.GetString("ECSmartAirTCHName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartAirTCName() As String
        Get
            Return ResourceManager.GetString("ECSmartAirTCName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartAirTHName() As String
        Get
            Return ResourceManager.GetString("ECSmartAirTHName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartAirTName() As String
        Get
            Return ResourceManager.GetString("ECSmartAirTName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartComfortModelName() As String
        Get
            Return ResourceManager.GetString("ECSmartComfortModelName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartComfortModelType() As String
        Get
            Return ResourceManager.GetString("ECSmartComfortModelType", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartComfortSName() As String
        Get
            Return ResourceManager.GetString("ECSmartComfortSName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartComfortTSFName() As String
        Get
            Return ResourceManager.GetString("ECSmartComfortTSFName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartComfortTSName() As String
        Get
            Return ResourceManager.GetString("ECSmartComfortTSName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartComfortTSOFName() As String
        Get
            Return ResourceManager.GetString("ECSmartComfortTSOFName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartComfortTSOName() As String
        Get
            Return ResourceManager.GetString("ECSmartComfortTSOName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartFullName() As String
        Get
            Return ResourceManager.GetString("ECSmartFullName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartSensor100() As String
        Get
            Return ResourceManager.GetString("ECSmartSensor100", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartSensor200() As String
        Get
            Return ResourceManager.GetString("ECSmartSensor200", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartSensorFC() As String
        Get
            Return ResourceManager.GetString("ECSmartSensorFC", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartSensorFCCF() As String
        Get
            Return ResourceManager.GetString("ECSmartSensorFCCF", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartSensorVAV() As String
        Get
            Return ResourceManager.GetString("ECSmartSensorVAV", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartVue() As String
        Get
            Return ResourceManager.GetString("ECSmartVue", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartVueC() As String
        Get
            Return ResourceManager.GetString("ECSmartVueC", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartVueCH() As String
        Get
            Return ResourceManager.GetString("ECSmartVueCH", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartVueCHM() As String
        Get
            Return ResourceManager.GetString("ECSmartVueCHM", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartVueCM() As String
        Get
            Return ResourceManager.GetString("ECSmartVueCM", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartVueH() As String
        Get
            Return ResourceManager.GetString("ECSmartVueH", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartVueHM() As String
        Get
            Return ResourceManager.GetString("ECSmartVueHM", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECSmartVueM() As String
        Get
            Return ResourceManager.GetString("ECSmartVueM", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecx400Name() As String
        Get
            Return ResourceManager.GetString("Ecx400Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecx410Name() As String
        Get
            Return ResourceManager.GetString("Ecx410Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecx420Name() As String
        Get
            Return ResourceManager.GetString("Ecx420Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECxBlind4LVName() As String
        Get
            Return ResourceManager.GetString("ECxBlind4LVName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECxBlind4Name() As String
        Get
            Return ResourceManager.GetString("ECxBlind4Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECxDuo2D2Name() As String
        Get
            Return ResourceManager.GetString("ECxDuo2D2Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECxLight4DALIName() As String
        Get
            Return ResourceManager.GetString("ECxLight4DALIName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECxLight4DName() As String
        Get
            Return ResourceManager.GetString("ECxLight4DName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECxLight4Name() As String
        Get
            Return ResourceManager.GetString("ECxLight4Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECxLightBlindModelName() As String
        Get
            Return ResourceManager.GetString("ECxLightBlindModelName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECxLightBlindModelType() As String
        Get
            Return ResourceManager.GetString("ECxLightBlindModelType", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ECxx50Name() As String
        Get
            Return ResourceManager.GetString("ECxx50Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property Ecys1000Name() As String
        Get
            Return ResourceManager.GetString("Ecys1000Name", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ExternalEmulatorInstallationId() As String
        Get
            Return ResourceManager.GetString("ExternalEmulatorInstallationId", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ExternalEmulatorProductName() As String
        Get
            Return ResourceManager.GetString("ExternalEmulatorProductName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property FilterDevicesTypes() As String
        Get
            Return ResourceManager.GetString("FilterDevicesTypes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property FirmwareFileExtension() As String
        Get
            Return ResourceManager.GetString("FirmwareFileExtension", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property FirmwareFileTemplateName() As String
        Get
            Return ResourceManager.GetString("FirmwareFileTemplateName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property FreeProgLonMarkObjectTypeIndex() As String
        Get
            Return ResourceManager.GetString("FreeProgLonMarkObjectTypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property HardwareInfoTypeIndex() As String
        Get
            Return ResourceManager.GetString("HardwareInfoTypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property HelpFileName() As String
        Get
            Return ResourceManager.GetString("HelpFileName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property IRRemoteModelName() As String
        Get
            Return ResourceManager.GetString("IRRemoteModelName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property IRRemoteModelType() As String
        Get
            Return ResourceManager.GetString("IRRemoteModelType", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property IRRemoteName() As String
        Get
            Return ResourceManager.GetString("IRRemoteName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property IsNvSetupFromTemplate() As String
        Get
            Return ResourceManager.GetString("IsNvSetupFromTemplate", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property KFactorTypeIndex() As String
        Get
            Return ResourceManager.GetString("KFactorTypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property LcdAboutScreenPreview() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("LcdAboutScreenPreview", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property LcdMainScreenPreview() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("LcdMainScreenPreview", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property LcdMainScreenPreviewECY() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("LcdMainScreenPreviewECY", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property LmoCommandName() As String
        Get
            Return ResourceManager.GetString("LmoCommandName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MainIcon() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("MainIcon", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property MultiSensorMLName() As String
        Get
            Return ResourceManager.GetString("MultiSensorMLName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MultiSensorMLTName() As String
        Get
            Return ResourceManager.GetString("MultiSensorMLTName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MultiSensorMName() As String
        Get
            Return ResourceManager.GetString("MultiSensorMName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MultiSensorModelName() As String
        Get
            Return ResourceManager.GetString("MultiSensorModelName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property MultiSensorModelType() As String
        Get
            Return ResourceManager.GetString("MultiSensorModelType", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property NodeObjectLonMarkObjectTypeIndex() As String
        Get
            Return ResourceManager.GetString("NodeObjectLonMarkObjectTypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ObjectOptionsTypeIndex() As String
        Get
            Return ResourceManager.GetString("ObjectOptionsTypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property OutputSignalTypesTypeIndex() As String
        Get
            Return ResourceManager.GetString("OutputSignalTypesTypeIndex", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ProductName() As String
        Get
            Return ResourceManager.GetString("ProductName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ProjectOpenExtensions() As String
        Get
            Return ResourceManager.GetString("ProjectOpenExtensions", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ProjectSaveExtension() As String
        Get
            Return ResourceManager.GetString("ProjectSaveExtension", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property RJ9GatewayModelName() As String
        Get
            Return ResourceManager.GetString("RJ9GatewayModelName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property RJ9GatewayModelType() As String
        Get
            Return ResourceManager.GetString("RJ9GatewayModelType", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property RJ9GatewayName() As String
        Get
            Return ResourceManager.GetString("RJ9GatewayName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ShortCompanyName() As String
        Get
            Return ResourceManager.GetString("ShortCompanyName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ShowSplashScreen() As String
        Get
            Return ResourceManager.GetString("ShowSplashScreen", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SmartButtonName() As String
        Get
            Return ResourceManager.GetString("SmartButtonName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SmartSenseCompanyLogo() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("SmartSenseCompanyLogo", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property SmartSenseCustomImage() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("SmartSenseCustomImage", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property SmartSenseLegacyCompanyLogo() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("SmartSenseLegacyCompanyLogo", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property SmartSenseLegacyCustomImage() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("SmartSenseLegacyCustomImage", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property SplashScreen() As System.Drawing.Bitmap
        Get
            Dim obj As Object = ResourceManager.GetObject("SplashScreen", resourceCulture)
            Return CType(obj,System.Drawing.Bitmap)
        End Get
    End Property
    
    Public Shared ReadOnly Property SupportedRequirements() As String
        Get
            Return ResourceManager.GetString("SupportedRequirements", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SupportedServerTypes() As String
        Get
            Return ResourceManager.GetString("SupportedServerTypes", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SupportedTechnologies() As String
        Get
            Return ResourceManager.GetString("SupportedTechnologies", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property SupportsDirectConnection() As String
        Get
            Return ResourceManager.GetString("SupportsDirectConnection", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property ToolboxBuilderFileName() As String
        Get
            Return ResourceManager.GetString("ToolboxBuilderFileName", resourceCulture)
        End Get
    End Property
    
    Public Shared ReadOnly Property UserCodeLibraryName() As String
        Get
            Return ResourceManager.GetString("UserCodeLibraryName", resourceCulture)
        End Get
    End Property
End Class
