' A property panel for a BACnet IP hardware output resource. Its editors are built automatically
' by the inherited builder and then adjusted as each one is created. The constructor subscribes to
' editor creation. Each container change moves the SignalType subscription from the old resource
' to the new one. A real signal-type change suspends layout and queues a full rebuild. During that
' rebuild the editor hook relabels the Minimum and Maximum editors and, for pulse width
' modulation, adds a link to the floating pair. Dispose removes both subscriptions.
Option Explicit On
Option Strict On

Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.UI.UIPlatforms.Common
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Win.ObjectTree

Public Class BacnetIPHardwareOutputConfiguration
    Inherits PropertyContainerDynamicUI

#Region "Properties"

    Private m_Application As GplApplication

    Public ReadOnly Property Application As GplApplication
        Get
            Return m_Application
        End Get
    End Property

    ''' <summary>
    ''' Gives a typed view of the inherited PropertyContainer. The cast in the getter throws if the
    ''' container holds some other resource type.
    ''' </summary>
    Shadows Property Resource As BacnetIPHardwareOutputResource
        Get
            Return CType(Me.PropertyContainer, BacnetIPHardwareOutputResource)
        End Get
        Set(value As BacnetIPHardwareOutputResource)
            Me.PropertyContainer = value
        End Set
    End Property


#End Region

#Region "Constructor"

    Public Sub New(ByVal application As GplApplication)
        m_Application = application

        ' This subscription stays for the panel's whole lifetime and is removed again in Dispose.
        AddHandler Me.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        RemoveHandler Me.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated

        ' Resource is Nothing when no container was ever assigned, so there is no SignalType
        ' handler to remove.
        If disposing AndAlso Me.Resource IsNot Nothing Then
            RemoveHandler Me.Resource.SignalType.ValueChanged, AddressOf OnSignalTypeChanged
        End If
    End Sub

    Protected Overrides Sub OnPropertyContainerChanged(oldContainer As IObjectPropertyContainer, newContainer As IObjectPropertyContainer)
        MyBase.OnPropertyContainerChanged(oldContainer, newContainer)
        ' Moving the subscription means only the currently shown resource's SignalType can trigger
        ' rebuilds. Both casts assume every container is a BacnetIPHardwareOutputResource.
        If Not oldContainer Is Nothing Then
            RemoveHandler CType(oldContainer, BacnetIPHardwareOutputResource).SignalType.ValueChanged, AddressOf OnSignalTypeChanged
        End If
        If Not newContainer Is Nothing Then
            AddHandler CType(newContainer, BacnetIPHardwareOutputResource).SignalType.ValueChanged, AddressOf OnSignalTypeChanged
        End If
    End Sub

    Public Overrides Sub BuildUI()

        Me.BuildAutoUI()

    End Sub

    Private Sub BuildAutoUI()
        Me.Builder.BuildUI(Me, Me.Resource)
    End Sub

    ''' <summary>
    ''' Runs once per editor the builder creates. The labels and the link depend on SignalType at
    ''' build time, which is why a signal change forces a full rebuild rather than a local update.
    ''' </summary>
    Private Sub OnEditorCreated(sender As Object, e As EditorCreatedEventArgs)
        If e.Property Is Me.Resource.Minimum Then
            UpdateMinimumPropertyEditorDisplayName(CType(e.Editor, PropertyEditor))
        End If
        If e.Property Is Me.Resource.Maximum Then
            UpdateMaximumPropertyEditorDisplayName(CType(e.Editor, PropertyEditor))
        End If

        If e.Property Is Me.Resource.SignalType Then
            If Me.Resource.SignalType.Value = BacnetIPOutputSignalType.PulseWidthModulation Then
                CreateFloatingResourceLink(CType(e.Editor, PropertyEditor))
            End If
        End If
    End Sub

    Private Sub OnSignalTypeChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
        ' Compares the root event's old and new values, so a notification that leaves the value
        ' unchanged does not rebuild the panel.
        If Not Object.Equals(e.RootEvent.OldValue, e.RootEvent.NewValue) Then
            Me.LayoutLogic.SuspendLayout()
            ' BeginInvoke posts the rebuild to the message queue. It therefore runs after this
            ' value-change notification has finished, not inside it.
            Me.BeginInvoke(New Action(AddressOf BuildUI))
        End If
    End Sub


    Private Sub UpdateMinimumPropertyEditorDisplayName(editor As PropertyEditor)
        If editor IsNot Nothing Then
            Dim sDisplayName As String = "Minimum:"


            ' For example, SignalType AM with SupportsHOA true gives "HOA OFF threshold:", while
            ' AM without HOA support keeps "Minimum:".
            If {BacnetIPOutputSignalType.AM, BacnetIPOutputSignalType.PulseWidthModulation}.Contains(Me.Resource.SignalType.Value) AndAlso Me.Resource.SupportsHOA() Then
                sDisplayName = "HOA OFF threshold:"
            End If

            editor.PropertyName = sDisplayName
        End If
    End Sub

    Private Sub UpdateMaximumPropertyEditorDisplayName(editor As PropertyEditor)
        If editor IsNot Nothing Then
            Dim sDisplayName As String = "Maximum:"

            If {BacnetIPOutputSignalType.AM, BacnetIPOutputSignalType.PulseWidthModulation}.Contains(Me.Resource.SignalType.Value) AndAlso Me.Resource.SupportsHOA() Then
                sDisplayName = "HOA ON threshold:"
            End If

            editor.PropertyName = sDisplayName
        End If
    End Sub

    ''' <summary>
    ''' When the resource has no floating pair, no link is added and the editor is left as built.
    ''' </summary>
    Private Sub CreateFloatingResourceLink(editor As PropertyEditor)
        Dim floatingRsrc As BacnetIPFloatingOutputResource = Me.Resource.GetFloatingResource()
        If Not floatingRsrc Is Nothing Then
            Dim lbl As New LinkLabel()
            lbl.AutoSize = True
            lbl.Cursor = Cursors.Hand
            lbl.Text = String.Format("Show floating pair config ({0})", CType(floatingRsrc, ResourceUsageInfo).Name)
            lbl.Font = New System.Drawing.Font("Tahoma", 8)
            lbl.LinkColor = System.Drawing.Color.CornflowerBlue

            ' The link is hosted by the editor, so every rebuild creates a fresh one along with
            ' the editor.
            editor.ExtraControls.Add(lbl)

            AddHandler lbl.LinkClicked, AddressOf OnFloatingResourceLinkClick
        End If
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub OnFloatingResourceLinkClick(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ' The floating resource is looked up again at click time rather than captured, so the
        ' click follows the current pairing.
        Dim floatingRsrc As BacnetIPFloatingOutputResource = Me.Resource.GetFloatingResource()
        If Not floatingRsrc Is Nothing Then
            ' Selects the tree node whose DisplayableResource wraps this exact floating resource
            ' instance, matched by reference.
            Me.TreeManager.RequestSelection(New IDisplayableObject() {Me.TreeManager.FindObject(Of DisplayableResource)(Function(obj As DisplayableResource) obj.Resource Is floatingRsrc)})
        End If
    End Sub

#End Region


End Class
