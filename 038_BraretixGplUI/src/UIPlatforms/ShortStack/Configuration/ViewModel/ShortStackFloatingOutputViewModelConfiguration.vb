' Builds the configuration UI for a floating output resource and adds a "Show output config" link
' under the editors of its OpenOutput and CloseOutput properties. The links are created as the
' builder reports each editor. Their visibility follows whether the chosen output resolves to a
' resource, and clicking one selects that resource in the tree. Handlers on both properties act
' before and after a change: before, they warn when the requested hardware output already has a
' signal type and can cancel the change; after, they refresh the matching link. These handlers
' move from the old to the new container whenever PropertyContainer changes, and are removed on
' disposal.
Option Strict On
Option Explicit On

Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports System.ComponentModel

Namespace UIPlatforms.ShortStack.Configuration.ViewModel

    Public Class ShortStackFloatingOutputViewModelConfiguration
        Inherits PropertyContainerDynamicUI

#Region "Fields"

        Private m_Application As GplApplication

        ''' <summary>
        ''' Both stay Nothing until the builder creates the matching editor, and are cleared on
        ''' disposal; OnOutputChanged checks for Nothing before touching them.
        ''' </summary>
        Private m_OpenOutputResourceLink As LinkLabel
        Private m_CloseOutputResourceLink As LinkLabel

#End Region

#Region "Properties"

        Public ReadOnly Property Application() As GplApplication
            Get
                Return m_Application
            End Get
        End Property

        ''' <summary>
        ''' Gives a typed view of the base PropertyContainer; the getter throws InvalidCastException
        ''' if the container is of any other type.
        ''' </summary>
        Public Overloads Property Resource() As Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel
            Get
                Return CType(MyBase.PropertyContainer, Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel)
            End Get
            Set(ByVal value As Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel)
                MyBase.PropertyContainer = value
            End Set
        End Property

#End Region

#Region "Methods"

        Public Sub New(ByVal application As GplApplication)
            m_Application = application
            ' Subscribing in the constructor puts the handler in place before BuildUI creates any
            ' editor.
            AddHandler Me.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            m_OpenOutputResourceLink = Nothing
            m_CloseOutputResourceLink = Nothing
            RemoveHandler Me.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
            ' Resource can be Nothing if no container was ever set, and then there are no property
            ' handlers to remove.
            If Resource IsNot Nothing Then
                RemoveHandler CType(Resource.CloseOutput, ObjectProperty).ValueChanged, AddressOf OnOutputChanged
                RemoveHandler CType(Resource.OpenOutput, ObjectProperty).ValueChanged, AddressOf OnOutputChanged
                RemoveHandler CType(Resource.CloseOutput, ObjectProperty).ValueChanging, AddressOf OnOutputChanging
                RemoveHandler CType(Resource.OpenOutput, ObjectProperty).ValueChanging, AddressOf OnOutputChanging
            End If
        End Sub

        ''' <summary>
        ''' Moving the handlers keeps the view listening only to the resource it shows, so a
        ''' replaced resource no longer calls back into it. Both casts assume every container is a
        ''' floating output resource view model.
        ''' </summary>
        Protected Overrides Sub OnPropertyContainerChanged(ByVal oldContainer As IObjectPropertyContainer, ByVal newContainer As IObjectPropertyContainer)
            MyBase.OnPropertyContainerChanged(oldContainer, newContainer)
            If oldContainer IsNot Nothing Then
                RemoveHandler CType(CType(oldContainer, Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel).CloseOutput, ObjectProperty).ValueChanged, AddressOf OnOutputChanged
                RemoveHandler CType(CType(oldContainer, Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel).OpenOutput, ObjectProperty).ValueChanged, AddressOf OnOutputChanged
                RemoveHandler CType(CType(oldContainer, Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel).CloseOutput, ObjectProperty).ValueChanging, AddressOf OnOutputChanging
                RemoveHandler CType(CType(oldContainer, Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel).OpenOutput, ObjectProperty).ValueChanging, AddressOf OnOutputChanging
            End If
            If newContainer IsNot Nothing Then
                AddHandler CType(CType(newContainer, Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel).CloseOutput, ObjectProperty).ValueChanged, AddressOf OnOutputChanged
                AddHandler CType(CType(newContainer, Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel).OpenOutput, ObjectProperty).ValueChanged, AddressOf OnOutputChanged
                AddHandler CType(CType(newContainer, Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel).CloseOutput, ObjectProperty).ValueChanging, AddressOf OnOutputChanging
                AddHandler CType(CType(newContainer, Model.Configuration.ShortStack.ViewModel.ShortStackFloatingOutputResourceViewModel).OpenOutput, ObjectProperty).ValueChanging, AddressOf OnOutputChanging
            End If
        End Sub

#End Region

        Public Overrides Sub BuildUI()
            Me.Builder.BuildUI(Me, Resource)
        End Sub

        Private Sub OnEditorCreated(ByVal sender As Object, ByVal e As Network.Win.EditorCreatedEventArgs)
            ' Matched by reference to the current Resource's properties, so editors for other
            ' properties get no link. Initial visibility is set here because OnOutputChanged runs
            ' only on later changes.
            If Object.ReferenceEquals(e.Property, Resource.OpenOutput) Then
                m_OpenOutputResourceLink = CreateResourceLink(e.Editor)
                m_OpenOutputResourceLink.Visible = (Resource.GetOpenOutputResource() IsNot Nothing)
            ElseIf Object.ReferenceEquals(e.Property, Resource.CloseOutput) Then
                m_CloseOutputResourceLink = CreateResourceLink(e.Editor)
                m_CloseOutputResourceLink.Visible = (Resource.GetCloseOutputResource() IsNot Nothing)
            End If
        End Sub

        Private Function CreateResourceLink(ByVal editor As Network.Win.PropertyEditor) As LinkLabel
            ' Which output a link follows is fixed when it is created, from the property its
            ' editor is bound to.
            Dim isOpenOuput = Object.ReferenceEquals(editor.BoundProperty, Resource.OpenOutput)

            ' Create link
            Dim linkResource = New LinkLabel
            linkResource.AutoSize = True
            linkResource.Cursor = Cursors.Hand
            linkResource.Text = "Show output config"
            linkResource.Font = New Drawing.Font("Tahoma", 8)
            linkResource.LinkColor = Drawing.Color.CornflowerBlue
            editor.ExtraControls.Add(linkResource)

            ' Handle link clicked
            AddHandler linkResource.LinkClicked, Sub()
                                                     ' The output resource is looked up at click time, so
                                                     ' the link follows whatever value is current then.
                                                     Dim clickedOutputResource = If(isOpenOuput, Resource.GetOpenOutputResource(), Resource.GetCloseOutputResource())

                                                     ' Select item
                                                     If clickedOutputResource IsNot Nothing Then
                                                         ' The tree object is matched by reference to the
                                                         ' output resource, and the single result is wrapped
                                                         ' in a one-element array for selection.
                                                         Me.TreeManager.RequestSelection({Me.TreeManager.FindObject(Of Common.Configuration.ObjectTree.DisplayableResource)(Function(obj) Object.ReferenceEquals(obj.Resource, clickedOutputResource))})
                                                     End If
                                                 End Sub
            Return linkResource
        End Function

        Private Sub OnOutputChanging(ByVal sender As Object, ByVal e As PropertyValueChangingEventArgs)
            ' Check if already used
            Dim requestRes = Resource.GetHardwareOutputResource(CType(e.NewValue, Integer))
            If requestRes IsNot Nothing AndAlso requestRes.SignalType.Value <> Model.Configuration.ShortStack.OutputSignalType.Unassigned Then
                Dim description = EnumTools.GetEnumMemberDescription(GetType(Model.Configuration.ShortStack.OutputSignalType), requestRes.SignalType.Value)
                Dim messageResult = MessageBox.Show(String.Format("The output '{0}' is configured in '{1}'.{2}Do you still want to use it in the floating pair?", requestRes.Name, description, Environment.NewLine), [Shared].Runtime.ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If messageResult <> DialogResult.Yes Then
                    ' Setting Cancel stops the change; a change notification carrying Nothing is
                    ' then raised for the same property.
                    e.Cancel = True
                    e.Property.NotifyValueChanged(e.Property, Nothing)
                End If
            End If
        End Sub

        Private Sub OnOutputChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
            ' Each link is refreshed only for its own property, and only after its editor has
            ' created it; otherwise the event is ignored.
            If Object.ReferenceEquals(e.Property, Resource.OpenOutput) AndAlso m_OpenOutputResourceLink IsNot Nothing Then
                m_OpenOutputResourceLink.Visible = (Resource.GetOpenOutputResource() IsNot Nothing)
            End If
            If Object.ReferenceEquals(e.Property, Resource.CloseOutput) AndAlso m_CloseOutputResourceLink IsNot Nothing Then
                m_CloseOutputResourceLink.Visible = (Resource.GetCloseOutputResource() IsNot Nothing)
            End If
        End Sub

    End Class
End Namespace
