' Hosts the generated property editors for one object-property container inside a user control.
' Assigning PropertyContainer stores the container, calls the OnPropertyContainerChanged hook and
' rebuilds the editors through a DynamicUIBuilder, after which UIBuilt is raised. The owning tree
' node uses the IPropertyContainerDisplayControl members to pause layout and queue its resume
' while a property value changes. Validate reports failure by throwing when any child control is
' in error.
Imports Braretix.Network.Win.UIGeneration
Imports RALNEZO = Braretix.Shared
Imports DCP = Braretix.Shared.Properties
Imports DWC = Braretix.Win.Controls

Namespace ObjectTree
Public Class PropertyContainerDynamicUI
    Inherits UserControl
    Implements IPropertyContainerDisplayControl, ISupportsValidation

#Region "events..."

    Public Event PropertyEditorCustomizing(ByVal sender As Object, ByVal e As DynamicUIPropertyEditorCustomizingEventArgs)

    ''' <summary>
    ''' Raised each time the editors have been built.
    ''' </summary>
    Public Event UIBuilt As EventHandler

    ''' <summary>
    ''' Raised before the editors are checked for errors, so handlers can set the errors that
    ''' depend on several properties.
    ''' </summary>
    Public Event EvaluateChildErrors As EventHandler

#End Region

#Region " Data Members... "

    Private m_TreeManager As DisplayableObjectTreeManager
    Private m_Container As DCP.IObjectPropertyContainer
    Private m_Builder As New DynamicUIBuilder
    Private m_UICustomizationHandler As New List(Of DynamicUICustomizationHandler)
    ''' <summary>
    ''' Layout deferral is bound to this control and is driven by SuspendLayoutLogic and
    ''' QueueResumeLayoutLogic.
    ''' </summary>
    Private m_LayoutLogic As New DWC.DelayedLayoutResumer(Me)

#End Region

#Region " Properties... "

    Public Property TreeManager As DisplayableObjectTreeManager Implements IObjectTreeDisplayControl.TreeManager
        Get
            Return m_TreeManager
        End Get
        Set(value As DisplayableObjectTreeManager)

            ' The builder is given the manager's state store, so it does not fall back to a store
            ' of its own. Setting Nothing keeps whatever store the builder already has.
            m_TreeManager = value
            If TreeManager IsNot Nothing Then
                m_Builder.PersistentStateStore = TreeManager.PersistentStateStore
            End If
        End Set
    End Property

#End Region

#Region " Methods... "

    Public ReadOnly Property LayoutLogic As DWC.DelayedLayoutResumer
        Get
            Return m_LayoutLogic
        End Get
    End Property

    Public ReadOnly Property Builder As DynamicUIBuilder
        Get
            Return m_Builder
        End Get
    End Property
    Public ReadOnly Property UICustomizationHandlers As List(Of DynamicUICustomizationHandler)
        Get
            Return m_UICustomizationHandler
        End Get
    End Property

    ''' <summary>
    ''' Lets outside code raise PropertyEditorCustomizing with this control as the sender, and
    ''' subclasses can intercept it through OnPropertyEditorCustomizing.
    ''' </summary>
    Public Sub NotifyPropertyEditorCustomizing(ByVal e As DynamicUIPropertyEditorCustomizingEventArgs)
        OnPropertyEditorCustomizing(Me, e)
    End Sub
    Protected Overridable Sub OnPropertyEditorCustomizing(ByVal sender As Object, ByVal e As DynamicUIPropertyEditorCustomizingEventArgs)
        RaiseEvent PropertyEditorCustomizing(sender, e)
    End Sub
    Public Overridable Sub BuildUI()
        ' The editors are built directly into this control, so everything it held before is
        ' disposed and replaced (see DynamicUIBuilder.InitializeTargetControl).
        m_Builder.BuildUI(Me, PropertyContainer)
        RaiseEvent UIBuilt(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Queues BuildUI on the control's thread and returns at once (at once when the control has no handle yet).
    ''' </summary>
    Public Sub BuildUIAsync()
        If IsHandleCreated Then
            BeginInvoke(New Action(AddressOf BuildUI))
        Else
            BuildUI()
        End If
    End Sub

    ''' <summary>
    ''' EvaluateChildErrors is raised first so handlers can mark errors that span several properties
    ''' before the scan. Any control found in error makes validation fail with an exception rather
    ''' than a return value.
    ''' </summary>
    Protected Overridable Sub ISupportsValidation_Validate() Implements ISupportsValidation.Validate
        RaiseEvent EvaluateChildErrors(Me, EventArgs.Empty)
        Dim en = ObjectBindingHelper.GetFirstControlInError(Me, True)
        If en IsNot Nothing Then
            Throw New Exception("Configuration error")
        End If
    End Sub

    ''' <summary>
    ''' Both layout members are private and reachable only through IPropertyContainerDisplayControl,
    ''' which is how PropertyContainerDisplayableObject pauses layout during a property change.
    ''' </summary>
    Private Sub QueueResumeLayoutLogic() Implements IPropertyContainerDisplayControl.QueueResumeLayoutLogic
        m_LayoutLogic.QueueResumeLayout()
    End Sub

    Private Sub SuspendLayoutLogic() Implements IPropertyContainerDisplayControl.SuspendLayoutLogic
        m_LayoutLogic.SuspendLayout()
    End Sub

#End Region

#Region " Container related implementation... "


    Public Property PropertyContainer As Braretix.Shared.Properties.IObjectPropertyContainer Implements IPropertyContainerDisplayControl.PropertyContainer
        Get
            Return m_Container
        End Get
        Set(value As Braretix.Shared.Properties.IObjectPropertyContainer)
            ' The old container is captured before it is overwritten so the hook receives both.
            ' BuildUI runs after the hook, so a subclass can adjust Builder there first. Assigning
            ' the same container again still rebuilds.
            Dim old = m_Container
            m_Container = value
            OnPropertyContainerChanged(old, m_Container)
            BuildUI()
        End Set
    End Property

    ''' <summary>
    ''' Empty by default.
    ''' </summary>
    Protected Overridable Sub OnPropertyContainerChanged(ByVal oldContainer As DCP.IObjectPropertyContainer, ByVal newContainer As DCP.IObjectPropertyContainer)

    End Sub

#End Region

End Class
End Namespace
