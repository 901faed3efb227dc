' Holds the menu tree and the scene manager for the SmartVue scene editor, wires the application
' and resource into this control, and picks which tree context-menu tools appear. Setting
' Application stores it and hands the same value to four alarm configurators. Setting Resource
' also picks up the scene manager from that resource's config. When the "TreePopup" dropdown
' opens, the handler reads the key and tag of the first selected node, along with its parent's key
' and the scene's parent scene. From these it builds flags that set the visibility of each tool in
' utmMain.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.SmartVueMap
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Win.Controls
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree

Namespace UIPlatforms.Bacnet
Partial Public Class SmartVueSceneConfigurator
    Inherits ScalableUserControl

#Region "controls"

    ''' <summary>
    ''' Tree nodes carry a Key string and a Tag that may be a SmartVueScene or an ISmartVueEntity;
    ''' the context-menu handler relies on both.
    ''' </summary>
    Public WithEvents utwMenu As Infragistics.Win.UltraWinTree.UltraTree

#End Region

#Region "enumeration naming"

#End Region

#Region "private fields"

    ''' <summary>
    ''' Only set through the Resource setter, so it changes only when a resource with a non-null
    ''' Config is assigned.
    ''' </summary>
    Private WithEvents m_SceneManager As SmartVueSceneManager

    'draw filter for checked nodes
    Private WithEvents m_DrawFilter As New TreeViewDrawFilter

#End Region

#Region "properties"

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overloads Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value

            ' Reads back through the getter, so all four configurators receive exactly the value
            ' just stored, including Nothing.
            SpaceTempAnalogValueAlarmConfigurator.Application = Me.Application
            HumidityAnalogValueAlarmConfigurator.Application = Me.Application
            CO2AnalogValueAlarmConfigurator.Application = Me.Application
            OccupancyBinaryValueAlarmConfigurator.Application = Me.Application

        End Set
    End Property

    Public Property Resource As BacnetSmartVueModuleResource
        Get
            Return m_Resource
        End Get
        Set(value As BacnetSmartVueModuleResource)
            m_Resource = value

            ' If the new resource or its Config is Nothing, m_SceneManager keeps whatever manager
            ' it held before.
            If value IsNot Nothing AndAlso value.Config IsNot Nothing Then
                m_SceneManager = value.Config.SceneManager
            End If
        End Set
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property CompilationOutput As SmartVueCompilationOutput
        Get
            Return m_CompilationOutput
        End Get
        Set(value As SmartVueCompilationOutput)
            m_CompilationOutput = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the manager taken from Resource; there is no setter.
    ''' </summary>
    Public ReadOnly Property SceneManager As SmartVueSceneManager
        Get
            Return m_SceneManager
        End Get
    End Property

    Public ReadOnly Property RegisterNameChanges As Dictionary(Of String, String)
        Get
            Return m_RegisterNameChanges
        End Get
    End Property

    Public ReadOnly Property RegisterNamesHasChanged As Boolean
        Get
            Return m_RegisterNamesHasChanged
        End Get
    End Property

#End Region


#Region "private properties"

    Private Property invokeSetProgrammerVisible As Boolean
        Get
            Return _invokeSetProgrammerVisible
        End Get
        Set(value As Boolean)
            _invokeSetProgrammerVisible = value
        End Set
    End Property
#End Region

#Region "ToolBar command"
    ''' <summary>
    ''' Runs before any toolbar dropdown opens; only the "TreePopup" tool is handled, and every
    ''' other dropdown passes through untouched.
    ''' </summary>
    Private Sub utmMain_BeforeToolDropdown(sender As Object, e As BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown
        If e.Tool.Key = "TreePopup" Then

            'disable context in case empty space is right clicked 
            If utwMenu.GetNodeFromPoint(utwMenu.PointToClient(Cursor.Position)) Is Nothing Then
                e.Cancel = True
                Exit Sub
            End If

            ' A click can land on a node while nothing is selected; cancelling here keeps the
            ' SelectedNodes(0) reads below from failing.
            If utwMenu.SelectedNodes.Count = 0 Then
                e.Cancel = True
                Exit Sub
            End If

            ' Nodes whose keys are in _NoContextMenuKeys never show the popup.
            If _NoContextMenuKeys.Contains(utwMenu.SelectedNodes(0).Key) Then
                e.Cancel = True
                Exit Sub
            End If

            ' Every flag below inspects only the first selected node; most are forced False when
            ' more than one node is selected.
            Dim multipleSelected As Boolean = utwMenu.SelectedNodes.Count > 1
            ' True when the first node is a scene whose parent scene is a Program; used below only
            ' to hide Delete.
            Dim isInProgramSection As Boolean = TypeOf utwMenu.SelectedNodes(0).Tag Is SmartVueScene AndAlso (CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ParentScene IsNot Nothing AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ParentScene.SceneType = SmartVueSceneType.Program)
            ' A single scene counts as a parent screen when it has no parent scene, or when it is
            ' itself of type Screen. Example: a top-level scene of any type gives True.
            Dim isParentScreenNode As Boolean = Not multipleSelected AndAlso TypeOf utwMenu.SelectedNodes(0).Tag Is SmartVueScene AndAlso (CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ParentScene Is Nothing OrElse CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).SceneType = SmartVueSceneType.Screen)
            Dim isParentInSubmenuSection As Boolean = isParentScreenNode AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.Submenu
            Dim isParentInCustomSection As Boolean = isParentScreenNode AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.Custom
            ' Any section except Undefined passes, so Submenu and Custom scenes also get the
            ' value-editing tools despite the name.
            Dim isParentInApplicationOrStatusSection As Boolean = isParentScreenNode AndAlso (Not CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.Undefined)
            Dim isEnumerationsNode As Boolean = Not multipleSelected AndAlso utwMenu.SelectedNodes(0).Key = "Enumerations"
            Dim isRegistersNode As Boolean = Not multipleSelected AndAlso (utwMenu.SelectedNodes(0).Key = "StandardRegisters" OrElse utwMenu.SelectedNodes(0).Key = "SharedRegisters")
            ' Unlike its neighbours, this flag is not gated by multipleSelected.
            Dim isConditionNode As Boolean = utwMenu.SelectedNodes(0).Key = "Conditions"
            ' Entity nodes directly under the "Scenes" node are excluded, so those entities get
            ' neither Delete nor Rename.
            Dim isNodeEntityExcludedScene As Boolean = Not multipleSelected AndAlso TypeOf utwMenu.SelectedNodes(0).Tag Is ISmartVueEntity AndAlso utwMenu.SelectedNodes(0).Parent.Key <> "Scenes"
            Dim isNodeRenamableFromContextMenu As Boolean = Not multipleSelected AndAlso TypeOf utwMenu.SelectedNodes(0).Tag Is ISmartVueEntity AndAlso utwMenu.SelectedNodes(0).Parent.Key <> "Scenes"
            Dim isInApplicationSection As Boolean = TypeOf utwMenu.SelectedNodes(0).Tag Is SmartVueScene AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.Application
            ' Every tool's visibility is rewritten each time the popup opens, so nothing carries
            ' over from the previous selection.
            utmMain.Tools("AddCustomScene").SharedProps.Visible = isParentScreenNode
            utmMain.Tools("NormalDisplay").SharedProps.Visible = isParentScreenNode AndAlso Not isInApplicationSection
            utmMain.Tools("EditValue").SharedProps.Visible = isParentInApplicationOrStatusSection
            utmMain.Tools("DisplayEditValue").SharedProps.Visible = isParentInApplicationOrStatusSection
            utmMain.Tools("ChangeRegister").SharedProps.Visible = isParentInApplicationOrStatusSection
            utmMain.Tools("SelectStringEnumeration").SharedProps.Visible = isParentInApplicationOrStatusSection
            utmMain.Tools("SelectValueEnumeration").SharedProps.Visible = isParentInApplicationOrStatusSection
            utmMain.Tools("SelectGroupEnumeration").SharedProps.Visible = isParentInApplicationOrStatusSection
            utmMain.Tools("AddSpecialScene").SharedProps.Visible = isParentScreenNode AndAlso Not isInApplicationSection
            utmMain.Tools("EditBaudRate").SharedProps.Visible = isParentInCustomSection
            utmMain.Tools("EditMacAddress").SharedProps.Visible = isParentInCustomSection
            utmMain.Tools("EditSubnetId").SharedProps.Visible = isParentInCustomSection
            utmMain.Tools("EditDateTime").SharedProps.Visible = isParentInCustomSection
            utmMain.Tools("AdjustContrast").SharedProps.Visible = isParentInCustomSection
            utmMain.Tools("AdjustMotionSensitivity").SharedProps.Visible = isParentInCustomSection
            utmMain.Tools("PasswordValidation").SharedProps.Visible = isParentInCustomSection
            utmMain.Tools("HardwareInfo").SharedProps.Visible = isParentInCustomSection
            utmMain.Tools("CalibrateSpaceTemp").SharedProps.Visible = isParentInCustomSection
            utmMain.Tools("CalibrateHumidity").SharedProps.Visible = isParentInCustomSection
            ' CalibrateCO2 is hidden unconditionally, whatever node is selected.
            utmMain.Tools("CalibrateCO2").SharedProps.Visible = False
            utmMain.Tools("WirelessCommissioning").SharedProps.Visible = isParentInCustomSection
            ' If(a, True, b) is the same as a OrElse b, so Exit shows for scenes in either the
            ' Submenu or the Custom section.
            utmMain.Tools("Exit").SharedProps.Visible = If(isParentInSubmenuSection, True, isParentInCustomSection)
            utmMain.Tools("AddSubMenu").SharedProps.Visible = If(isParentInSubmenuSection, True, isParentInCustomSection)
            utmMain.Tools("AddRegister").SharedProps.Visible = isRegistersNode
            utmMain.Tools("AddEnumeration").SharedProps.Visible = isEnumerationsNode
            utmMain.Tools("AddCondition").SharedProps.Visible = isConditionNode
            ' Copy, Cut and Paste are always hidden in this menu.
            utmMain.Tools("Copy").SharedProps.Visible = False
            utmMain.Tools("Cut").SharedProps.Visible = False
            utmMain.Tools("Paste").SharedProps.Visible = False
            ' Delete needs a single entity node outside "Scenes" that is not a child of a Program
            ' scene.
            utmMain.Tools("Delete").SharedProps.Visible = isNodeEntityExcludedScene AndAlso Not isInProgramSection
            utmMain.Tools("Rename").SharedProps.Visible = isNodeRenamableFromContextMenu
        End If
    End Sub

#End Region
End Class
End Namespace
