' Declares the scene configurator's tab pages, tree and popup container fields, and exposes its
' application, module resource, compilation output and scene manager as properties. Assigning
' Resource also takes the scene manager from the resource's config, and SceneManager then returns
' it. When the tree popup is about to open, utmMain_BeforeToolDropdown reads the key and tag of
' the first selected node. From them it works out a set of boolean cases and shows or hides each
' context-menu tool.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI.Utils
Imports Braretix.Network.Win
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    ''' <summary>
    ''' WithEvents on these control fields lets their events be bound with Handles clauses in this
    ''' class.
    ''' </summary>
    Private WithEvents utabpSubMenu As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents UltraPopupControlContainer1 As Infragistics.Win.Misc.UltraPopupControlContainer
    Private WithEvents utabFunction As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Private WithEvents UltraTabSharedControlsPage2 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Private WithEvents utabDisplayOrEdit As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabPasswordValidation As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabChangeRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabShowHardwareInfo As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabSelectStringEnum As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabValueRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabEnumerations As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabCompilationErrors As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabConditions As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabEnumRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabDelayRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabValidityRegister As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabSelectValueEnum As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabSelectGroupEnum As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabGeneralOptions As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabAllRegisters As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabAllConditions As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabAllEnumerations As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabAllScenes As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Private WithEvents utabEditDateTime As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    ''' <summary>
    ''' Unlike the other controls this tree is Public; its selected nodes' Key and Tag values decide
    ''' which popup tools are shown.
    ''' </summary>
    Public WithEvents utwMenu As Infragistics.Win.UltraWinTree.UltraTree

    ''' <summary>
    ''' In this part of the class the field is assigned only by the Resource setter, so SceneManager
    ''' returns Nothing until a resource with a non-null Config has been assigned.
    ''' </summary>
    Private WithEvents m_SceneManager As SmartVueSceneManager

#Region "Properties"
    ''' <summary>
    ''' The application
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property Application() As GplApplication
        Get
            Return Me.m_Application
        End Get
        Set(value As GplApplication)
            Me.m_Application = value
        End Set
    End Property

    ''' <summary>
    ''' The module resource
    ''' </summary>
    Public Property Resource() As IPSmartVueModuleResource
        Get
            Return m_Resource
        End Get
        Set(value As IPSmartVueModuleResource)
            Me.m_Resource = value
            ' When the new resource or its Config is Nothing, the scene manager is left as it was,
            ' so it can still belong to an earlier resource.
            If Not value Is Nothing AndAlso Not value.Config Is Nothing Then
                m_SceneManager = value.Config.SceneManager
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid and from designer serialization, so it is only ever set from
    ''' code at run time.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property CompilationOutput() As SmartVueCompilationOutput
        Get
            Return Me.m_CompilationOutput
        End Get
        Set(value As SmartVueCompilationOutput)
            Me.m_CompilationOutput = value
        End Set
    End Property

    ''' <summary>
    ''' The scene manager
    ''' </summary>
    Public ReadOnly Property SceneManager() As SmartVueSceneManager
        Get
            Return Me.m_SceneManager
        End Get
    End Property

    Public ReadOnly Property RegisterNameChanges() As Dictionary(Of String, String)
        Get
            Return Me.m_RegisterNameChanges
        End Get
    End Property

    Public ReadOnly Property RegisterNamesHasChanged() As Boolean
        Get
            Return Me.m_RegisterNamesHasChanged
        End Get
    End Property

    ''' <summary>
    ''' Plain private wrapper over the backing field, with no extra logic in either accessor.
    ''' </summary>
    Private Property invokeSetProgrammerVisible() As Boolean
        Get
            Return _invokeSetProgrammerVisible
        End Get
        Set(value As Boolean)
            _invokeSetProgrammerVisible = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Tool visibility is recomputed every time the popup opens, so the menu always matches the
    ''' current tree selection rather than whatever was selected the last time.
    ''' </summary>
    Private Sub utmMain_BeforeToolDropdown(sender As Object, e As BeforeToolDropdownEventArgs) Handles utmMain.BeforeToolDropdown
        Dim group1 As Boolean
        Dim group2 As Boolean

        ' Only the tree's context popup is handled; dropdowns of every other tool open unchanged.
        If e.Tool.Key = "TreePopup" Then
            ' Cancel if the click position is not over a node
            If utwMenu.GetNodeFromPoint(utwMenu.PointToClient(Control.MousePosition)) Is Nothing Then

                ' The mouse position is converted to tree coordinates, so a right-click on empty
                ' tree space cancels the popup instead of acting on a stale selection.
                e.Cancel = True
                Exit Sub
            End If

            ' Every case below reads SelectedNodes(0), so an empty selection must cancel before
            ' any of them is evaluated.
            If utwMenu.SelectedNodes.Count = 0 Then
                e.Cancel = True
                Exit Sub
            End If


            ' Nodes whose keys are listed in _NoContextMenuKeys never get a popup.
            If _NoContextMenuKeys.Contains(utwMenu.SelectedNodes(0).Key) Then
                e.Cancel = True
                Exit Sub
            End If

            ' True when more than one node is selected, so "Not isNotMultipleSelection" below
            ' means a single selection.
            Dim isNotMultipleSelection = utwMenu.SelectedNodes.Count > 1

            ' True when the first node is a scene whose parent scene is of type Program; it is
            ' used only to hide Delete.
            Dim forbidNonFactoryRegisterOperation = TypeOf utwMenu.SelectedNodes(0).Tag Is SmartVueScene AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ParentScene IsNot Nothing AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ParentScene.SceneType = SmartVueSceneType.Program
            'Cas1
            group1 = Not isNotMultipleSelection AndAlso TypeOf utwMenu.SelectedNodes(0).Tag Is SmartVueScene AndAlso (CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).ParentScene Is Nothing OrElse CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).SceneType = SmartVueSceneType.Screen)
            'Cas2
            group2 = group1 AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.MenuScenes

            ' group1 means a single selected scene that either has no parent or is a Screen scene;
            ' case3 narrows it to the Custom section, case4 to any defined section. For example, a
            ' single Screen scene in MenuScenes gives group1, group2 and case4 True and case3
            ' False.
            Dim case3 As Boolean = group1 AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.Custom
            Dim case4 As Boolean = group1 AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section <> SmartVueSceneSection.Undefined


            ' case5 and case6 compare against fixed node keys and need a single selection; case7
            ' does not check the count, so Add Condition still shows when several nodes are
            ' selected and the first one is Conditions.
            Dim case5 As Boolean = Not isNotMultipleSelection AndAlso (utwMenu.SelectedNodes(0).Key = "Enumerations")
            Dim case6 As Boolean = Not isNotMultipleSelection AndAlso (utwMenu.SelectedNodes(0).Key = "StandardRegisters" OrElse utwMenu.SelectedNodes(0).Key = "SharedRegisters")
            Dim case7 As Boolean = utwMenu.SelectedNodes(0).Key = "Conditions"
            ' case8 and case9 are computed identically: a single entity node that is not a direct
            ' child of Scenes. case8 drives Delete, which is further hidden by
            ' forbidNonFactoryRegisterOperation, and case9 drives Rename.
            Dim case8 As Boolean = Not isNotMultipleSelection AndAlso TypeOf (utwMenu.SelectedNodes(0).Tag) Is ISmartVueEntity AndAlso utwMenu.SelectedNodes(0).Parent.Key <> "Scenes"
            Dim case9 As Boolean = Not isNotMultipleSelection AndAlso TypeOf (utwMenu.SelectedNodes(0).Tag) Is ISmartVueEntity AndAlso utwMenu.SelectedNodes(0).Parent.Key <> "Scenes"

            ' Scenes in the MainRollingScenes section lose NormalDisplay and AddSpecialScene,
            ' although AddCustomScene still follows group1.
            Dim isMainScene = TypeOf utwMenu.SelectedNodes(0).Tag Is SmartVueScene AndAlso CType(utwMenu.SelectedNodes(0).Tag, SmartVueScene).Section = SmartVueSceneSection.MainRollingScenes

            'Cas1
            Me.utmMain.Tools("AddCustomScene").SharedProps.Visible = group1
            Me.utmMain.Tools("NormalDisplay").SharedProps.Visible = group1 AndAlso Not isMainScene
            ' The value, register and enumeration editing tools all follow case4, so they are
            ' offered for any defined section, including MenuScenes and Custom.
            Me.utmMain.Tools("EditValue").SharedProps.Visible = case4
            Me.utmMain.Tools("DisplayEditValue").SharedProps.Visible = case4
            Me.utmMain.Tools("ChangeRegister").SharedProps.Visible = case4
            Me.utmMain.Tools("SelectStringEnumeration").SharedProps.Visible = case4
            Me.utmMain.Tools("SelectValueEnumeration").SharedProps.Visible = case4
            Me.utmMain.Tools("SelectGroupEnumeration").SharedProps.Visible = case4
            Me.utmMain.Tools("AddSpecialScene").SharedProps.Visible = group1 AndAlso Not isMainScene
            'Cas3
            Me.utmMain.Tools("EditSubnetId").SharedProps.Visible = case3
            ' These device settings tools are offered only for top-level or Screen scenes in the
            ' Custom section.
            Me.utmMain.Tools("EditDateTime").SharedProps.Visible = case3
            Me.utmMain.Tools("AdjustContrast").SharedProps.Visible = case3
            Me.utmMain.Tools("AdjustMotionSensitivity").SharedProps.Visible = case3
            Me.utmMain.Tools("PasswordValidation").SharedProps.Visible = case3
            Me.utmMain.Tools("HardwareInfo").SharedProps.Visible = case3
            Me.utmMain.Tools("CalibrateSpaceTemp").SharedProps.Visible = case3
            Me.utmMain.Tools("CalibrateHumidity").SharedProps.Visible = case3
            ' CalibrateCO2 is hidden in every case, whatever the selection.
            Me.utmMain.Tools("CalibrateCO2").SharedProps.Visible = False
            'Cas3 et cas2
            Me.utmMain.Tools("Exit").SharedProps.Visible = If(group2, True, case3)
            ' If(group2, True, case3) is the same as group2 OrElse case3, and it applies to both
            ' Exit and AddSubMenu: a MenuScenes or Custom scene shows them, and a scene in any
            ' other section hides them.
            Me.utmMain.Tools("AddSubMenu").SharedProps.Visible = If(group2, True, case3)
            ' Each Add tool is tied to its own container node: registers to the standard or shared
            ' register nodes, enumerations to Enumerations, and conditions to Conditions.
            Me.utmMain.Tools("AddRegister").SharedProps.Visible = case6
            Me.utmMain.Tools("AddEnumeration").SharedProps.Visible = case5
            Me.utmMain.Tools("AddCondition").SharedProps.Visible = case7
            ' The clipboard tools are hidden in every case.
            Me.utmMain.Tools("Copy").SharedProps.Visible = False
            Me.utmMain.Tools("Cut").SharedProps.Visible = False
            Me.utmMain.Tools("Paste").SharedProps.Visible = False
            'cas 8
            Me.utmMain.Tools("Delete").SharedProps.Visible = case8 AndAlso Not forbidNonFactoryRegisterOperation
            'cas 9
            Me.utmMain.Tools("Rename").SharedProps.Visible = case9

        End If


    End Sub

End Class
