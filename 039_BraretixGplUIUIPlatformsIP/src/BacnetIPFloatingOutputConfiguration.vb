' Provides the editor UI for a floating output resource that pairs an open output with a close
' output. The constructor subscribes to editor creation, so the editors for both outputs each get
' a link that selects the chosen hardware output in the object tree. When the container changes,
' the value-changing and value-changed handlers move from the old resource to the new one.
' Value-changing asks for confirmation when the chosen output already has a signal type, and
' value-changed shows or hides the links. Dispose detaches the same handlers.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Public Class BacnetIPFloatingOutputConfiguration
  Inherits PropertyContainerDynamicUI

  Private ReadOnly m_Application As GplApplication
  ''' <summary>
  ''' These stay Nothing until the builder creates the matching editor, which is why OnOutputChanged
  ''' checks them first.
  ''' </summary>
  Private m_OpenOutputResourceLink As LinkLabel
  Private m_CloseOutputResourceLink As LinkLabel

  Public ReadOnly Property Application As GplApplication
    Get
      Return Me.m_Application
    End Get
  End Property

  Public Property Resource As BacnetIPFloatingOutputResource
    Get
      ' The cast throws if the base container is set to any other type.
      Return CType(MyBase.PropertyContainer, BacnetIPFloatingOutputResource)
    End Get
    Set
      MyBase.PropertyContainer = Value
    End Set
  End Property

  Public Sub New(application As GplApplication)
    Me.m_Application = application
    ' This subscription lasts for the object's lifetime and is removed only in Dispose.
    AddHandler MyBase.Builder.EditorCreator.EditorCreated, AddressOf Me.OnEditorCreated
  End Sub

  Protected Overrides Sub Dispose(disposing As Boolean)
    MyBase.Dispose(disposing)
    Me.m_OpenOutputResourceLink = Nothing
    Me.m_CloseOutputResourceLink = Nothing
    RemoveHandler MyBase.Builder.EditorCreator.EditorCreated, AddressOf Me.OnEditorCreated
    ' Resource can be Nothing if the control is disposed before a container was assigned.
    If Me.Resource IsNot Nothing Then
      RemoveHandler Me.Resource.CloseOutput.ValueChanged, AddressOf Me.OnOutputChanged
      RemoveHandler Me.Resource.OpenOutput.ValueChanged, AddressOf Me.OnOutputChanged
      RemoveHandler Me.Resource.CloseOutput.ValueChanging, AddressOf Me.OnOutputChanging
      RemoveHandler Me.Resource.OpenOutput.ValueChanging, AddressOf Me.OnOutputChanging
    End If
  End Sub

  Protected Overrides Sub OnPropertyContainerChanged(oldContainer As IObjectPropertyContainer, newContainer As IObjectPropertyContainer)
    MyBase.OnPropertyContainerChanged(oldContainer, newContainer)
    If oldContainer IsNot Nothing Then
      ' The old container is assumed to be a floating output resource, so it is cast without a
      ' type check.
      Dim container As BacnetIPFloatingOutputResource = CType(oldContainer, BacnetIPFloatingOutputResource)
      RemoveHandler container.CloseOutput.ValueChanged, AddressOf Me.OnOutputChanged
      RemoveHandler container.OpenOutput.ValueChanged, AddressOf Me.OnOutputChanged
      RemoveHandler container.CloseOutput.ValueChanging, AddressOf Me.OnOutputChanging
      RemoveHandler container.OpenOutput.ValueChanging, AddressOf Me.OnOutputChanging
    End If
    If newContainer IsNot Nothing Then
      Dim container2 As BacnetIPFloatingOutputResource = CType(newContainer, BacnetIPFloatingOutputResource)
      AddHandler container2.CloseOutput.ValueChanged, AddressOf Me.OnOutputChanged
      AddHandler container2.OpenOutput.ValueChanged, AddressOf Me.OnOutputChanged
      AddHandler container2.CloseOutput.ValueChanging, AddressOf Me.OnOutputChanging
      AddHandler container2.OpenOutput.ValueChanging, AddressOf Me.OnOutputChanging
    End If
  End Sub

  Public Overrides Sub BuildUI()
    MyBase.Builder.BuildUI(Me, Me.Resource)
  End Sub

      Private Sub OnEditorCreated(sender As Object, e As EditorCreatedEventArgs)
          ' This runs once per created editor, and only the OpenOutput and CloseOutput editors get
          ' a link, matched by reference. The link is visible only while the property resolves to
          ' a hardware output.
          If e.Property Is Me.Resource.OpenOutput Then
              Me.m_OpenOutputResourceLink = Me.CreateResourceLink(e.Editor)
              Me.m_OpenOutputResourceLink.Visible = Me.Resource.GetOpenOutputResource() IsNot Nothing
          ElseIf e.Property Is Me.Resource.CloseOutput Then
              Me.m_CloseOutputResourceLink = Me.CreateResourceLink(e.Editor)
              Me.m_CloseOutputResourceLink.Visible = Me.Resource.GetCloseOutputResource() IsNot Nothing
          End If
      End Sub

      Private Function CreateResourceLink(editor As PropertyEditor) As LinkLabel
          ' The side is fixed when the link is made, but the output is looked up again on each
          ' click, so the link follows the current value.
          Dim isOpenOutput As Boolean = editor.BoundProperty Is Me.Resource.OpenOutput
          Dim resourceLink As New LinkLabel()
          resourceLink.AutoSize = True
          resourceLink.Cursor = Cursors.Hand
          resourceLink.Text = "Show output config"
          resourceLink.Font = New Font("Tahoma", 8.0F)
          resourceLink.LinkColor = Color.CornflowerBlue
          editor.ExtraControls.Add(resourceLink)
          AddHandler resourceLink.LinkClicked, Sub()
                                                   Dim output As BacnetIPHardwareOutputResource = If(isOpenOutput, Me.Resource.GetOpenOutputResource(), Me.Resource.GetCloseOutputResource())
                                                   If output IsNot Nothing Then
                                                       ' This selects the single tree node whose Resource
                                                       ' is that same output instance.
                                                       Me.TreeManager.RequestSelection(New IDisplayableObject() {
                                                           Me.TreeManager.FindObject(Of DisplayableResource)(Function(obj) obj.Resource Is output)})
                                                   End If
                                               End Sub
          Return resourceLink
      End Function

      Private Sub OnOutputChanging(sender As Object, e As PropertyValueChangingEventArgs)
    ' The new value is read as an integer and resolved before it is committed. An output whose
    ' signal type is Unassigned passes without a prompt. For any other signal type, the prompt
    ' names the type's enum description as the place where the output is configured.
    Dim output As BacnetIPHardwareOutputResource = Me.Resource.GetHardwareOutputResource(CInt(e.NewValue))
    If output IsNot Nothing AndAlso output.SignalType.Value <> BacnetIPOutputSignalType.Unassigned Then
      Dim configWindow As String = EnumTools.GetEnumMemberDescription(GetType(BacnetIPOutputSignalType), output.SignalType.Value)
      If MessageBox.Show($"The output '{output.Name}' is configured in '{configWindow}'.{Environment.NewLine}Do you still want to use it in the floating pair?", ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
        ' Answering No cancels the change, and the property is then notified with a Nothing
        ' argument.
        e.Cancel = True
        e.Property.NotifyValueChanged(e.Property, Nothing)
      End If
    End If
  End Sub

  Private Sub OnOutputChanged(sender As Object, e As PropertyValueChangedEventArgs)
    ' The link visibility is updated only for the property that changed, and only once its editor
    ' has been built.
    If e.Property Is Me.Resource.OpenOutput AndAlso Me.m_OpenOutputResourceLink IsNot Nothing Then
      Me.m_OpenOutputResourceLink.Visible = Me.Resource.GetOpenOutputResource() IsNot Nothing
    End If
    If e.Property Is Me.Resource.CloseOutput AndAlso Me.m_CloseOutputResourceLink IsNot Nothing Then
      Me.m_CloseOutputResourceLink.Visible = Me.Resource.GetCloseOutputResource() IsNot Nothing
    End If
  End Sub
End Class
