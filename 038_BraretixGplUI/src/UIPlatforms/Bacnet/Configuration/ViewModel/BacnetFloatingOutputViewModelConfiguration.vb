' A configuration panel for a floating output resource view model, whose property editors are laid
' out by a dynamic builder. When the builder creates the editors for the open and close output
' properties, a hyperlink label is added to each; the link selects the referenced hardware output
' in the object tree. Whenever the resource is replaced, the ValueChanging and ValueChanged
' subscriptions move from the old resource to the new one. The changing handler asks the user to
' confirm picking a hardware output whose signal type value is non-zero, and the changed handler
' refreshes link visibility. Dispose detaches every handler.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports Braretix.Shared.Tools

Namespace UIPlatforms.Bacnet.Configuration.ViewModel

   Public Class BacnetFloatingOutputViewModelConfiguration
      Inherits PropertyContainerDynamicUI


#Region "Members"

      ''' <summary>
      ''' Assigned once in the constructor and only read back through the Application property.
      ''' </summary>
      Private m_Application As GplApplication

      ''' <summary>
      ''' Stays Nothing until the builder creates the open output editor, and is reset in Dispose,
      ''' so every use must check for Nothing first.
      ''' </summary>
      Private m_OpenOutputResourceLink As LinkLabel

      Private m_CloseOutputResourceLink As LinkLabel

#End Region


#Region "Properties"

      ''' <summary>
      ''' Get the hosting <see cref="GplApplication"/>
      ''' </summary>
      ''' <Remarks>
      ''' Usefull in child panels to create new object during configuration
      ''' </Remarks>
      Public ReadOnly Property Application As GplApplication
         Get
            Return m_Application
         End Get
      End Property

      ''' <summary>
      ''' Get/Set the resource to configure
      ''' </summary>
      Public Shadows Property Resource As BacnetFloatingOutputResourceViewModel
         Get
            ' Yields Nothing when no container is set, and throws InvalidCastException if a
            ' container of another type was assigned.
            Return DirectCast(PropertyContainer, BacnetFloatingOutputResourceViewModel)
         End Get
         Set(ByVal value As BacnetFloatingOutputResourceViewModel)
            PropertyContainer = value
         End Set
      End Property

#End Region

#Region "Constructor"

      Public Sub New(ByVal application As GplApplication)
         m_Application = application
         ' Subscribing in the constructor guarantees the handler is attached before any BuildUI
         ' call creates editors.
         AddHandler Me.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
      End Sub

      Protected Overrides Sub Dispose(ByVal disposing As Boolean)
         MyBase.Dispose(disposing)

         m_OpenOutputResourceLink = Nothing
         m_CloseOutputResourceLink = Nothing

         RemoveHandler Me.Builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated

         ' Resource is Nothing if no container was ever assigned, in which case no value handlers
         ' were attached.
         If (Me.Resource IsNot Nothing) Then
            RemoveHandler Me.Resource.CloseOutput.ValueChanged, AddressOf OnOutputChanged
            RemoveHandler Me.Resource.OpenOutput.ValueChanged, AddressOf OnOutputChanged
            RemoveHandler Me.Resource.CloseOutput.ValueChanging, AddressOf OnOutputChanging
            RemoveHandler Me.Resource.OpenOutput.ValueChanging, AddressOf OnOutputChanging
         End If

      End Sub

#End Region


#Region "Methods"


      ''' <summary>
      ''' Both containers are cast on the assumption that only BacnetFloatingOutputResourceViewModel
      ''' instances are assigned. Both output properties share one handler pair, which tells them
      ''' apart through e.Property or e.NewValue.
      ''' </summary>
      Protected Overrides Sub OnPropertyContainerChanged(ByVal oldContainer As IObjectPropertyContainer, ByVal newContainer As IObjectPropertyContainer)
         MyBase.OnPropertyContainerChanged(oldContainer, newContainer)

         If (oldContainer IsNot Nothing) Then
            RemoveHandler DirectCast(oldContainer, BacnetFloatingOutputResourceViewModel).CloseOutput.ValueChanged, AddressOf OnOutputChanged
            RemoveHandler DirectCast(oldContainer, BacnetFloatingOutputResourceViewModel).OpenOutput.ValueChanged, AddressOf OnOutputChanged

            RemoveHandler DirectCast(oldContainer, BacnetFloatingOutputResourceViewModel).CloseOutput.ValueChanging, AddressOf OnOutputChanging
            RemoveHandler DirectCast(oldContainer, BacnetFloatingOutputResourceViewModel).OpenOutput.ValueChanging, AddressOf OnOutputChanging
         End If

         If (newContainer IsNot Nothing) Then
            AddHandler DirectCast(newContainer, BacnetFloatingOutputResourceViewModel).CloseOutput.ValueChanged, AddressOf OnOutputChanged
            AddHandler DirectCast(newContainer, BacnetFloatingOutputResourceViewModel).OpenOutput.ValueChanged, AddressOf OnOutputChanged

            AddHandler DirectCast(newContainer, BacnetFloatingOutputResourceViewModel).CloseOutput.ValueChanging, AddressOf OnOutputChanging
            AddHandler DirectCast(newContainer, BacnetFloatingOutputResourceViewModel).OpenOutput.ValueChanging, AddressOf OnOutputChanging
         End If

      End Sub


      ''' <summary>
      ''' Build the UI
      ''' </summary>
      Public Overrides Sub BuildUI()
         ' The EditorCreated events raised during this build are what attach the resource links.
         Me.Builder.BuildUI(Me, Me.Resource)
      End Sub

      Private Sub OnEditorCreated(ByVal sender As Object, ByVal e As EditorCreatedEventArgs)

         ' Each link starts visible only when its property currently resolves to a hardware
         ' output.
         If (e.Property Is Me.Resource.OpenOutput) Then
            m_OpenOutputResourceLink = CreateResourceLink(e.Editor)
            m_OpenOutputResourceLink.Visible = (Me.Resource.GetOpenOutputResource() IsNot Nothing)

         ElseIf (e.Property Is Me.Resource.CloseOutput) Then
            m_CloseOutputResourceLink = CreateResourceLink(e.Editor)
            m_CloseOutputResourceLink.Visible = (Me.Resource.GetCloseOutputResource() IsNot Nothing)

         End If
      End Sub

      Private Function CreateResourceLink(ByVal editor As PropertyEditor) As LinkLabel
         ' Create resource link hyperlink label and the navigation to the referenced output

         Dim isOpenCmd As Boolean = (editor.BoundProperty Is Me.Resource.OpenOutput)

         Dim resourceLink As New LinkLabel()
         resourceLink.AutoSize = True
         resourceLink.Cursor = Cursors.Hand
         resourceLink.Text = "Show output config"
         resourceLink.Font = New Font("Tahoma", 8.0F)
         resourceLink.LinkColor = Color.CornflowerBlue

         editor.ExtraControls.Add(resourceLink)

         ' The lambda captures isOpenCmd but looks up the target at click time, so it follows
         ' later selection changes instead of the value present when the link was created.
         Dim navigateToResource = Sub(sender As Object, e As LinkLabelLinkClickedEventArgs)
                                     Dim targetResource As BacnetHardwareOutputResource = If(isOpenCmd, Me.Resource.GetOpenOutputResource(), Me.Resource.GetCloseOutputResource())

                                     If (targetResource Is Nothing) Then
                                        Return
                                     End If

                                     ' The tree node is matched by reference to the resolved
                                     ' resource, then passed as a one-element selection request.
                                     TreeManager.RequestSelection(New IDisplayableObject() {TreeManager.FindObject(Of DisplayableResource)(Function(obj) obj.Resource Is targetResource)})
                                  End Sub

         AddHandler resourceLink.LinkClicked, navigateToResource
         Return resourceLink
      End Function

      Private Sub OnOutputChanging(ByVal sender As Object, ByVal e As PropertyValueChangingEventArgs)

         ' The proposed value is converted with CInt and resolved to a hardware output. The user
         ' is only warned when that output exists and has a non-zero signal type value.
         Dim hwOutput As BacnetHardwareOutputResource = Me.Resource.GetHardwareOutputResource(CInt(e.NewValue))
         If (hwOutput Is Nothing) OrElse (hwOutput.SignalType.Value = 0) Then
            Return
         End If

         ' Uses the description of the enum member, so the dialog shows readable text rather than
         ' the raw value.
         Dim outputType = EnumTools.GetEnumMemberDescription(GetType(OutputSignalType), DirectCast(hwOutput.SignalType.Value, [Enum]))

         If (MessageBox.Show(String.Format("The output '{0}' is configured in '{1}'.{2}Do you still want to use it in the floating pair?", hwOutput.Name, outputType, System.Environment.NewLine),
                             ApplicationInformation.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes) Then

            ' Setting Cancel vetoes the change. NotifyValueChanged then raises a change
            ' notification for the property, which still holds its previous value, so listeners
            ' can re-read it.
            e.Cancel = True
            e.Property.NotifyValueChanged(e.Property, Nothing)
         End If
      End Sub

      Private Sub OnOutputChanged(ByVal sender As Object, ByVal e As PropertyValueChangedEventArgs)
         ' Update link visibility

         If (e.Property Is Me.Resource.OpenOutput) AndAlso (m_OpenOutputResourceLink IsNot Nothing) Then
            ' Only the link belonging to the changed property is refreshed. The Nothing checks
            ' cover changes that arrive before BuildUI has created the editors, or after Dispose.
            m_OpenOutputResourceLink.Visible = (Me.Resource.GetOpenOutputResource() IsNot Nothing)
         End If

         If (e.Property Is Me.Resource.CloseOutput) AndAlso (m_CloseOutputResourceLink IsNot Nothing) Then
            m_CloseOutputResourceLink.Visible = (Me.Resource.GetCloseOutputResource() IsNot Nothing)
         End If
      End Sub


#End Region

   End Class

End Namespace
