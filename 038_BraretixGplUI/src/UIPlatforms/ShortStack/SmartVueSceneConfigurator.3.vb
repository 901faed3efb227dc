' Sets up a SmartVue scene configurator control and decides which items of its tree context menu
' are shown. Setting Resource also takes the scene manager from the resource's configuration.
' CompilationOutput, SceneManager and the register-rename properties give access to the control's
' own fields. Before the "TreePopup" menu opens, the handler first cancels it in some cases: the
' cursor is not over a node, nothing is selected, or the first selected node's key is in
' _NoContextMenuKeys. Otherwise it sorts the first selected node by its Tag and Key into flags,
' and those flags set each tool's visibility.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI.Utils
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Shared

Namespace UIPlatforms.ShortStack

    Partial Public Class SmartVueSceneConfigurator
        Inherits System.Windows.Forms.UserControl


        Public Property Resource() As ShortStackSmartVueModuleResource
            Get
                Return m_Resource
            End Get
            Set(ByVal value As ShortStackSmartVueModuleResource)
                ' The resource is stored even when it is Nothing.
                m_Resource = value
                ' When the value or its Config is Nothing, m_SceneManager keeps whatever manager
                ' it held before, so SceneManager can still return an earlier resource's manager.
                If value Is Nothing OrElse value.Config Is Nothing Then Return
                ' Because m_SceneManager is declared WithEvents, assigning it here moves any
                ' Handles-bound event handlers onto the new manager.
                m_SceneManager = value.Config.SceneManager
            End Set
        End Property

        ''' <summary>
        ''' Filled only through the Resource setter and read through SceneManager.
        ''' </summary>
        Private WithEvents m_SceneManager As SmartVueSceneManager
        Private WithEvents m_DrawFilter As New TreeViewDrawFilter

        ''' <summary>
        ''' Current compilation output, might be set whenever the tree is in compile, download or upload mode.
        ''' </summary>
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property CompilationOutput() As SmartVueCompilationOutput
            Get
                Return m_CompilationOutput
            End Get
            Set(ByVal value As SmartVueCompilationOutput)
                m_CompilationOutput = value
            End Set
        End Property

        Public ReadOnly Property SceneManager() As SmartVueSceneManager
            Get
                Return m_SceneManager
            End Get
        End Property

        ''' <summary>
        ''' Returns the field's own dictionary object, so changes made by callers affect the
        ''' control's state.
        ''' </summary>
        Public ReadOnly Property RegisterNameChanges() As Dictionary(Of String, String)
            Get
                Return m_RegisterNameChanges
            End Get
        End Property

        Public ReadOnly Property RegisterNamesHasChanged() As Boolean
            Get
                Return m_RegisterNamesHasChanged
            End Get
        End Property

        Private Sub utmMain_BeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown
            ' Only the tree popup is filtered here, and every other dropdown opens unchanged.
            If e.Tool.Key <> "TreePopup" Then Return
            ' MousePosition is in screen coordinates, so it is converted to tree client
            ' coordinates first, and a right-click on empty tree space cancels the menu.
            If utwMenu.GetNodeFromPoint(utwMenu.PointToClient(MousePosition)) Is Nothing Then
                e.Cancel = True
            ElseIf utwMenu.SelectedNodes.Count = 0 OrElse _NoContextMenuKeys.Contains(utwMenu.SelectedNodes(0).Key) Then
                e.Cancel = True
            Else
                Dim miltiple = utwMenu.SelectedNodes.Count > 1 'check if tree node is multiple.
                ' True when the first node is a scene whose parent scene has the AdvancedCondition
                ' type, and it is used only to hide Delete.
                Dim advancedScene = TypeOf utwMenu.SelectedNodes(0).Tag Is SmartVueScene AndAlso _
                                    CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ParentScene IsNot Nothing AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ParentScene.SceneType = SmartVueSceneType.AdvancedCondition
                ' A single selected scene counts as a scene when it has no parent or is itself an
                ' AdvancedScene, so a child such as a condition scene is excluded.
                Dim isScene = Not miltiple AndAlso TypeOf utwMenu.SelectedNodes(0).Tag Is SmartVueScene AndAlso _
                              (CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ParentScene Is Nothing OrElse _
                              CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).SceneType = SmartVueSceneType.AdvancedScene)

                '---- New tree menu ----'
                Dim IsAlarms = isScene AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.Alarms
                Dim isScenes = isScene AndAlso (CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.Scenes)
                ' Matches any section other than the enum's zero value, so it is true for Alarms
                ' and Scenes sections as well.
                Dim IsAdvancedConditions = isScene AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section <> 0
                Dim IsAdvRegistersEnumeration = Not miltiple AndAlso utwMenu.SelectedNodes(0).Key = "Enumerations"
                Dim IsAdvRegisters = Not miltiple AndAlso (utwMenu.SelectedNodes(0).Key = "StandardRegisters" OrElse utwMenu.SelectedNodes(0).Key = "SharedRegisters")
                ' Unlike the other key tests, this one is not limited to a single selection.
                Dim IsAdvConditions = utwMenu.SelectedNodes(0).Key = "Conditions"
                ' Reads Parent.Key, so the node is expected to have a parent node.
                Dim IsSingleSelection = Not miltiple AndAlso utwMenu.SelectedNodes(0).Tag IsNot Nothing AndAlso TypeOf utwMenu.SelectedNodes(0).Tag Is ISmartVueEntity AndAlso utwMenu.SelectedNodes(0).Parent.Key <> "Scenes"
                Dim IsRenmaedSpecail = Not miltiple AndAlso utwMenu.SelectedNodes(0).Tag IsNot Nothing AndAlso TypeOf utwMenu.SelectedNodes(0).Tag Is ISmartVueEntity AndAlso utwMenu.SelectedNodes(0).Parent.Key <> "Scenes"
                ' Unlike isScene, this ignores multiple selection and parent checks.
                Dim IsAdvancedSceneNode = TypeOf utwMenu.SelectedNodes(0).Tag Is SmartVueScene AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.AdvancedMenuScenes

                '---- End New tree menu ----'


                utmMain.Tools("AddCustomScene").SharedProps.Visible = isScene
                ' For example, a single top-level scene in the AdvancedMenuScenes section shows
                ' AddCustomScene but hides NormalDisplay.
                utmMain.Tools("NormalDisplay").SharedProps.Visible = isScene AndAlso Not IsAdvancedSceneNode

                ' The value, register and enumeration editing tools all follow the same flag.
                utmMain.Tools("EditValue").SharedProps.Visible = IsAdvancedConditions
                utmMain.Tools("DisplayEditValue").SharedProps.Visible = IsAdvancedConditions
                utmMain.Tools("ChangeRegister").SharedProps.Visible = IsAdvancedConditions
                utmMain.Tools("SelectStringEnumeration").SharedProps.Visible = IsAdvancedConditions
                utmMain.Tools("SelectValueEnumeration").SharedProps.Visible = IsAdvancedConditions
                utmMain.Tools("SelectGroupEnumeration").SharedProps.Visible = IsAdvancedConditions

                utmMain.Tools("AddSpecialScene").SharedProps.Visible = isScene AndAlso Not IsAdvancedSceneNode

                ' Device tools appear only for a single scene in the Scenes section.
                utmMain.Tools("EditSubnetId").SharedProps.Visible = isScenes
                utmMain.Tools("EditDateTime").SharedProps.Visible = isScenes
                utmMain.Tools("AdjustContrast").SharedProps.Visible = isScenes
                utmMain.Tools("AdjustMotionSensitivity").SharedProps.Visible = isScenes
                utmMain.Tools("PasswordValidation").SharedProps.Visible = isScenes
                utmMain.Tools("HardwareInfo").SharedProps.Visible = isScenes
                utmMain.Tools("CalibrateSpaceTemp").SharedProps.Visible = isScenes
                utmMain.Tools("CalibrateHumidity").SharedProps.Visible = isScenes
                ' CalibrateCO2 stays hidden whatever is selected.
                utmMain.Tools("CalibrateCO2").SharedProps.Visible = False
                utmMain.Tools("WirelessCommissioning").SharedProps.Visible = isScenes

                ' Equivalent to IsAlarms OrElse isScenes, so Exit and AddSubMenu show for scenes
                ' in either the Alarms or the Scenes section.
                utmMain.Tools("Exit").SharedProps.Visible = If(IsAlarms, True, isScenes)
                utmMain.Tools("AddSubMenu").SharedProps.Visible = If(IsAlarms, True, isScenes)
                utmMain.Tools("AddRegister").SharedProps.Visible = IsAdvRegisters
                utmMain.Tools("AddEnumeration").SharedProps.Visible = IsAdvRegistersEnumeration
                utmMain.Tools("AddCondition").SharedProps.Visible = IsAdvConditions

                ' The clipboard tools are hidden for every node.
                utmMain.Tools("Copy").SharedProps.Visible = False
                utmMain.Tools("Cut").SharedProps.Visible = False
                utmMain.Tools("Paste").SharedProps.Visible = False
                ' Delete needs a single ISmartVueEntity node that is not directly under "Scenes"
                ' and is not a child of an AdvancedCondition scene.
                utmMain.Tools("Delete").SharedProps.Visible = IsSingleSelection AndAlso Not advancedScene
                ' Rename uses the same entity and parent test as Delete but without the
                ' advanced-condition exclusion.
                utmMain.Tools("Rename").SharedProps.Visible = IsRenmaedSpecail
            End If
        End Sub

    End Class
End Namespace
