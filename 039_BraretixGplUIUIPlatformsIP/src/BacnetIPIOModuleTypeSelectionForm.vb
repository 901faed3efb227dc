' Lets the user pick a BACnet IP IO module type from a combo box and exposes the chosen id as
' ModuleId. FillModulesCombo rebuilds the combo from SelectableModuleTypes, filtered by AllowNone.
' It runs on Load, and again whenever either property changes after the combo's handle exists.
' Selecting an entry writes ModuleId, and setting ModuleId from code reselects the matching entry.
' The m_Blocked flag stops these two paths from triggering each other.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI
Imports Braretix.Network.Win
Imports Braretix.Shared.Collections

Public Class BacnetIPIOModuleTypeSelectionForm
    ''' <summary>
    ''' The entry with this id is left out of the combo whenever AllowNone is False.
    ''' </summary>
    Private Const NoneModuleId As Integer = 0
    Private Const DefaultModuleId As Integer = 1

#Region "Properties"

#Region "Application"
    Private m_Application As GplApplication
    Public Property Application As GplApplication
        Get
            Return m_Application
        End Get
        Set(value As GplApplication)
            m_Application = value
        End Set
    End Property
#End Region

    Private m_SelectableModuleTypes As List(Of BacnetIPIOModuleInfo)
    Private m_ModuleId As Integer = DefaultModuleId
    Private m_AllowNone As Boolean = True
    ''' <summary>
    ''' True while code sets the combo selection or writes ModuleId from the combo event, so the
    ''' setter and SelectedIndexChanged do not re-enter each other.
    ''' </summary>
    Private m_Blocked As Boolean

    Public Property ModuleId As Integer
        Get
            Return m_ModuleId
        End Get
        Set(value As Integer)
            m_ModuleId = value

            ' Before the combo's handle exists the value is only stored, and Load's
            ' FillModulesCombo selects the matching entry later.
            If Not m_Blocked AndAlso cbModules.IsHandleCreated AndAlso Not cbModules.IsDisposed Then
                RefreshModulesComboSelection()
            End If
        End Set
    End Property

    Public Property AllowNone As Boolean
        Get
            Return m_AllowNone
        End Get
        Set(value As Boolean)
            If value <> m_AllowNone Then
                m_AllowNone = value
                If cbModules.IsHandleCreated AndAlso Not cbModules.IsDisposed Then
                    FillModulesCombo()
                End If
            End If
        End Set
    End Property

    Public Property SelectableModuleTypes As List(Of BacnetIPIOModuleInfo)
        Get
            If m_SelectableModuleTypes Is Nothing Then
                ' When unset, an empty list is returned, so the combo stays empty; items added to
                ' that returned list are not kept.
                Return New List(Of BacnetIPIOModuleInfo)
            Else
                Return m_SelectableModuleTypes
            End If
        End Get
        Set(value As List(Of BacnetIPIOModuleInfo))
            ' This compares references, so assigning the same list instance after changing its
            ' contents does not refill the combo.
            If value IsNot m_SelectableModuleTypes Then
                m_SelectableModuleTypes = value
                If cbModules.IsHandleCreated AndAlso Not cbModules.IsDisposed Then
                    FillModulesCombo()
                End If
            End If
        End Set
    End Property
#End Region

#Region "Methods"

#Region "Constructors & Destructor"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

    Private Sub BacnetObjectSetValueForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FillModulesCombo()
    End Sub

    Private Sub cbModules_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbModules.SelectedIndexChanged
        If cbModules.SelectedItem IsNot Nothing AndAlso Not m_Blocked Then
            m_Blocked = True
            ' With m_Blocked set, the ModuleId setter skips RefreshModulesComboSelection, because
            ' the combo already shows this item.
            ModuleId = CInt(CType(cbModules.SelectedItem, CustomEnumItem).NumericValue)
            m_Blocked = False
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' While IsInError is True, the dialog stays open and DialogResult is left unchanged.
        If Not IsInError Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FillModulesCombo()
        cbModules.Items.Clear()

        For Each module_ In SelectableModuleTypes
            If module_.Id <> NoneModuleId OrElse AllowNone Then
                'Get the module type id//name
                Dim item As CustomEnumItem = New CustomEnumItem(module_.Id, module_.Name)
                cbModules.Items.Add(item)
                ' With ModuleId 1 and entries 0, 1 and 2, the entry for 1 is selected; if no entry
                ' matches, nothing is selected here.
                If item.NumericValue = ModuleId Then
                    'Lock protection & select item.
                    m_Blocked = True
                    cbModules.SelectedItem = item
                    m_Blocked = False
                End If
            End If
        Next
    End Sub

    Private Sub RefreshModulesComboSelection()
        Dim selected As CustomEnumItem = Nothing
        For Each item As CustomEnumItem In cbModules.Items
            ' If no entry matches, for example ModuleId 0 with AllowNone False, selected stays
            ' Nothing and the combo shows no selection while ModuleId keeps its value.
            If item.NumericValue = ModuleId Then
                selected = item
                Exit For
            End If
        Next
        'Lock protection & select
        m_Blocked = True
        cbModules.SelectedItem = selected
        m_Blocked = False
    End Sub

#End Region
End Class
