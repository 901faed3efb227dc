Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, images, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module UI_Strings

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Braretix.Gpl.UI.UI_Strings", GetType(UI_Strings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property GplApplication_ConnectToDevice_DeviceNotRecognized() As String
            Get
                Return ResourceManager.GetString("GplApplication_ConnectToDevice_DeviceNotRecognized", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DrawingDocumentInfo_PageSize_DescriptionAttribute() As String
            Get
                Return ResourceManager.GetString("DrawingDocumentInfo_PageSize_DescriptionAttribute", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_CategoryAttribute_Layout() As String
            Get
                Return ResourceManager.GetString("General_CategoryAttribute_Layout", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_AddCodeSnippetFromFile_NodeAlreadyExists() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_AddCodeSnippetFromFile_NodeAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_AddCodeSnippetFromFile_UnexpectedError() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_AddCodeSnippetFromFile_UnexpectedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_AddDroppedFiles_CannotDragFolders() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_AddDroppedFiles_CannotDragFolders", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_AddFolder_NewFolderName() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_AddFolder_NewFolderName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_AddFolder_UnexpectedError() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_AddFolder_UnexpectedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_AddProjectFromFile_NodeAlreadyExists() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_AddProjectFromFile_NodeAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_AddProjectFromFile_UnexpectedError() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_AddProjectFromFile_UnexpectedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_DeleteSelectedNode_ConfirmDelete() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_DeleteSelectedNode_ConfirmDelete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_treeView_AfterLabelEdit_Empty() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_treeView_AfterLabelEdit_Empty", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_treeView_AfterLabelEdit_InvalidCharacters() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_treeView_AfterLabelEdit_InvalidCharacters", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_treeView_AfterLabelEdit_NameAlreadyUsed() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_treeView_AfterLabelEdit_NameAlreadyUsed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_treeView_AfterLabelEdit_NameAlreadyUsed_Replace() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_treeView_AfterLabelEdit_NameAlreadyUsed_Replace", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_treeView_AfterLabelEdit_UnexpectedError() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_treeView_AfterLabelEdit_UnexpectedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CodeLibraryManager_treeView_DragDrop_NodeAlreadyExists() As String
            Get
                Return ResourceManager.GetString("CodeLibraryManager_treeView_DragDrop_NodeAlreadyExists", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DrawingDocumentInfo_SaveSelectionAsCodeSnippet_UnexpectedError() As String
            Get
                Return ResourceManager.GetString("DrawingDocumentInfo_SaveSelectionAsCodeSnippet_UnexpectedError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DrawingForm_DragDrop_NotCustomBlock() As String
            Get
                Return ResourceManager.GetString("DrawingForm_DragDrop_NotCustomBlock", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FloatingOutputList_DataGridView1_CellClick_DeconfiguringErrorOccured() As String
            Get
                Return ResourceManager.GetString("FloatingOutputList_DataGridView1_CellClick_DeconfiguringErrorOccured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FloatingOutputList_DataGridView1_CellClick_DeleteConfiguration() As String
            Get
                Return ResourceManager.GetString("FloatingOutputList_DataGridView1_CellClick_DeleteConfiguration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_ConfigurationErrorOccured() As String
            Get
                Return ResourceManager.GetString("General_ConfigurationErrorOccured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_DeviceMustBePresent() As String
            Get
                Return ResourceManager.GetString("General_DeviceMustBePresent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_DeviceMustBeSelected() As String
            Get
                Return ResourceManager.GetString("General_DeviceMustBeSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_DeviceNotSelected() As String
            Get
                Return ResourceManager.GetString("General_DeviceNotSelected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_MustConnectToDevice() As String
            Get
                Return ResourceManager.GetString("General_MustConnectToDevice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_NoDeviceConnected() As String
            Get
                Return ResourceManager.GetString("General_NoDeviceConnected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_NoProjectFound() As String
            Get
                Return ResourceManager.GetString("General_NoProjectFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_NoProjectOpened() As String
            Get
                Return ResourceManager.GetString("General_NoProjectOpened", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property General_RequestedOperationErrorOccured() As String
            Get
                Return ResourceManager.GetString("General_RequestedOperationErrorOccured", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GenericExtensionList_DataGridView1_CellClick_DeleteConfiguration() As String
            Get
                Return ResourceManager.GetString("GenericExtensionList_DataGridView1_CellClick_DeleteConfiguration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GplApplication_CloseProject_SaveProject() As String
            Get
                Return ResourceManager.GetString("GplApplication_CloseProject_SaveProject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GplApplication_ExportProjectToDevice_ConfirmExport() As String
            Get
                Return ResourceManager.GetString("GplApplication_ExportProjectToDevice_ConfirmExport", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GplApplication_ExportProjectToDevice_OverrideDeviceProject() As String
            Get
                Return ResourceManager.GetString("GplApplication_ExportProjectToDevice_OverrideDeviceProject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GplApplication_ManageProjectContext_DeleteDocument() As String
            Get
                Return ResourceManager.GetString("GplApplication_ManageProjectContext_DeleteDocument", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HardwareIOsViewer_AddFloatingPair() As String
            Get
                Return ResourceManager.GetString("HardwareIOsViewer_AddFloatingPair", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HardwareIOsViewer_DeleteFloatingPair() As String
            Get
                Return ResourceManager.GetString("HardwareIOsViewer_DeleteFloatingPair", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property HardwareIOsViewer_DeleteFloatingPairConfirmation() As String
            Get
                Return ResourceManager.GetString("HardwareIOsViewer_DeleteFloatingPairConfirmation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeuronChipUIPlatform_OnCopyLimitedResource_FormText() As String
            Get
                Return ResourceManager.GetString("NeuronChipUIPlatform_OnCopyLimitedResource_FormText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeuronChipUIPlatform_OnCopyLimitedResource_InstructionsText() As String
            Get
                Return ResourceManager.GetString("NeuronChipUIPlatform_OnCopyLimitedResource_InstructionsText", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeuronChipUIPlatform_OnGotoOutgoingTag_TagNameNotFound() As String
            Get
                Return ResourceManager.GetString("NeuronChipUIPlatform_OnGotoOutgoingTag_TagNameNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeuronChipUIPlatform_OnNetworkVariableChangeFormat_PathNotFound() As String
            Get
                Return ResourceManager.GetString("NeuronChipUIPlatform_OnNetworkVariableChangeFormat_PathNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeuronChipUIPlatform_OnNetworkVariableChangeType_DeviceMustBeOnline() As String
            Get
                Return ResourceManager.GetString("NeuronChipUIPlatform_OnNetworkVariableChangeType_DeviceMustBeOnline", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NeuronChipUIPlatform_OnNetworkVariableChangeType_NotFound() As String
            Get
                Return ResourceManager.GetString("NeuronChipUIPlatform_OnNetworkVariableChangeType_NotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PageSetupDialog_NoPrinter() As String
            Get
                Return ResourceManager.GetString("PageSetupDialog_NoPrinter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PageSetupDialog_OK_Button_Click_PageContainsErrors() As String
            Get
                Return ResourceManager.GetString("PageSetupDialog_OK_Button_Click_PageContainsErrors", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Project_Resolution_IsResolving() As String
            Get
                Return ResourceManager.GetString("Project_Resolution_IsResolving", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TranstableConfiguration_PasteTableToolStripMenuItem_Click_CannotPasteInput() As String
            Get
                Return ResourceManager.GetString("TranstableConfiguration_PasteTableToolStripMenuItem_Click_CannotPasteInput", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TranstableConfiguration_PasteTableToolStripMenuItem_Click_CannotPasteValue() As String
            Get
                Return ResourceManager.GetString("TranstableConfiguration_PasteTableToolStripMenuItem_Click_CannotPasteValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VavFlowSensorConfiguration_btResetCalibration_Click1_ResetCalibration() As String
            Get
                Return ResourceManager.GetString("VavFlowSensorConfiguration_btResetCalibration_Click1_ResetCalibration", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WirelessInputConfiguration_CheckLearnedModule_ContinueLearning() As String
            Get
                Return ResourceManager.GetString("WirelessInputConfiguration_CheckLearnedModule_ContinueLearning", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WirelessInputConfiguration_CheckLearnedModule_ModuleIdAlreadyAssigned() As String
            Get
                Return ResourceManager.GetString("WirelessInputConfiguration_CheckLearnedModule_ModuleIdAlreadyAssigned", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WirelessModuleConfiguration_Learn_NoModule() As String
            Get
                Return ResourceManager.GetString("WirelessModuleConfiguration_Learn_NoModule", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WirelessModuleConfiguration_Learn_WhileDebugActive() As String
            Get
                Return ResourceManager.GetString("WirelessModuleConfiguration_Learn_WhileDebugActive", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property WirelessModuleList_DataGridView1_CellClick_DeleteConfiguration() As String
            Get
                Return ResourceManager.GetString("WirelessModuleList_DataGridView1_CellClick_DeleteConfiguration", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
