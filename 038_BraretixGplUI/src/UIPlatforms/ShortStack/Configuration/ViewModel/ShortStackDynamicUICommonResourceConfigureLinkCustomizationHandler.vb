' Adds a "Configure..." link beside the editor of a common-resource user's CommonNetworkName
' property. Clicking the link asks the tree manager to select the displayable resource whose
' Resource is the same object as the user's CommonResource. Each customized editor is recorded in
' a dictionary together with its link and property, and its Disposed event is hooked so that the
' entry is dropped when the editor goes away. Dispose unhooks every editor still recorded and
' clears the dictionary before the base disposal, so no editor keeps a handler pointing back at
' this object.
Option Strict On
Option Explicit On

Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack.Configuration.ViewModel

    Public Class ShortStackDynamicUICommonResourceConfigureLinkCustomizationHandler
        Inherits DynamicUICustomizationHandler

        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

        ''' <summary>
        ''' The IsDisposed guard makes a second call do nothing. Entries are unhooked before Clear
        ''' because after it the editors could no longer be reached.
        ''' </summary>
        Public Overrides Sub Dispose()
            If Not MyBase.IsDisposed Then
                For Each pair In Me.CustomizedEditorInfos
                    UnregisterEditorCustomizationHandlers(pair.Key, pair.Value)
                Next
                Me.CustomizedEditorInfos.Clear()
                MyBase.Dispose()
            End If
        End Sub

        Private ReadOnly Property ResourceManager As Model.Configuration.ResourceManager
            Get
                Return CType(Me.DynamicUIControl.TreeManager, DisplayableResourceManager).Application.ProjectManager.Project.ResourceManager
            End Get
        End Property

#Region "Control Customization"

        Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Accepts only when the owner is a ShortStackCommonResourceUserViewModel and the property
        ''' is that owner's own CommonNetworkName instance, compared by reference. The editor
        ''' argument is not inspected.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As Network.Win.PropertyEditor) As Boolean
            If TypeOf prop.Owner Is ShortStackCommonResourceUserViewModel AndAlso prop Is CType(prop.Owner, ShortStackCommonResourceUserViewModel).CommonNetworkName Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As Network.Win.PropertyEditor)
            ' Customization goes ahead only when the base notification returns True; otherwise no
            ' link is added and nothing is recorded.
            If MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
                ' The cast relies on CanCustomizePropertyEditor having accepted this property; any
                ' other owner type would throw InvalidCastException here.
                Dim commonNetworkToConfigure = CType(prop.Owner, ShortStackCommonResourceUserViewModel)
                Dim linkConfigureCommonResource = New LinkLabel With {.AutoSize = True, .Cursor = Cursors.Hand, .Text = "Configure...", .Font = s_LinkFont, .LinkColor = Drawing.Color.CornflowerBlue, .Enabled = True}
                If prop Is commonNetworkToConfigure.CommonNetworkName Then
                    ' The lambda captures this editor's view model, so each link configures the
                    ' resource of the editor it was created for.
                    AddHandler linkConfigureCommonResource.Click, Sub(ByVal clickSender As Object, ByVal clickEvent As EventArgs)
                                                                      ConfigureCommonResource(commonNetworkToConfigure)
                                                                  End Sub
                End If
                editor.ExtraControls.Add(linkConfigureCommonResource)
                Dim info = New EditorCustomizationInfo() With {.CommonResourceUser = commonNetworkToConfigure, .ConfigureLink = linkConfigureCommonResource, .Property = prop}
                ' Dictionary.Add throws ArgumentException if the same editor is customized again
                ' while its earlier entry is still present.
                m_CustomizedEditorInfos.Add(editor, info)
                ' Hooking Disposed lets the entry be removed when an editor is disposed on its
                ' own, before this handler is.
                RegisterEditorCustomizationHandlers(editor, info)
            End If
        End Sub

        Private ReadOnly Property CustomizedEditorInfos As Dictionary(Of Network.Win.PropertyEditor, EditorCustomizationInfo)
            Get
                Return m_CustomizedEditorInfos
            End Get
        End Property

        Private Class EditorCustomizationInfo
            Public Property CommonResourceUser As Model.Configuration.Common.ViewModel.ComponentViewModel
            Public Property [Property] As ObjectProperty
            Public Property ConfigureLink As LinkLabel
        End Class

        ''' <summary>
        ''' Keyed by editor. An entry lives from customization until either its editor or this
        ''' handler is disposed.
        ''' </summary>
        Private m_CustomizedEditorInfos As New Dictionary(Of Network.Win.PropertyEditor, EditorCustomizationInfo)

        ' One font shared by every "Configure..." link.
        Private Shared ReadOnly s_LinkFont As New Drawing.Font("Tahoma", 8)

        Private Sub RegisterEditorCustomizationHandlers(ByVal editor As Network.Win.PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
            AddHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
        End Sub

        ''' <summary>
        ''' The customization info plays no part in unhooking; only the Disposed handler is removed.
        ''' </summary>
        Private Sub UnregisterEditorCustomizationHandlers(ByVal editor As Network.Win.PropertyEditor, ByVal customizationInfo As EditorCustomizationInfo)
            RemoveHandler editor.Disposed, AddressOf OnCustomizedEditorsDisposed
        End Sub

        Private Sub OnCustomizedEditorsDisposed(ByVal sender As Object, ByVal e As EventArgs)
            Dim editor = CType(sender, Network.Win.PropertyEditor)
            Dim customizationInfo As EditorCustomizationInfo = Nothing
            ' TryGetValue leaves customizationInfo as Nothing for an editor that is not recorded,
            ' such as one already removed by Dispose, so the event is then ignored.
            Call Me.CustomizedEditorInfos.TryGetValue(editor, customizationInfo)
            If customizationInfo IsNot Nothing Then
                UnregisterEditorCustomizationHandlers(editor, customizationInfo)
                Me.CustomizedEditorInfos.Remove(editor)
            End If
        End Sub

#End Region

        Private Sub ConfigureCommonResource(ByVal commonResourceUser As ShortStackCommonResourceUserViewModel)
            ' The resource is found by reference to the CommonResource object, not by equality,
            ' and the single result is wrapped in a one-element array for RequestSelection.
            Me.DynamicUIControl.TreeManager.RequestSelection({Me.DynamicUIControl.TreeManager.FindObject(Of DisplayableResource)(Function(obj) Object.ReferenceEquals(obj.Resource, commonResourceUser.CommonResource))})
        End Sub

    End Class

End Namespace
