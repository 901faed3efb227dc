' Adds a "Configure..." link to the editor of a ShortStack resource's ReportableFormat property.
' Clicking it opens the format editor for the resource's model resource, limited to boolean
' formats when the resource, or every container of a multiple selection, allows only boolean
' formats. When the edit is confirmed in a multiple selection, the new format is cloned onto each
' selected resource that can take it, and the containers that fail are handed to the tree manager
' as warnings on the property. Replication of property changes across the selection is suspended
' for the whole edit and resumed in a Finally block.
Option Strict On
Option Explicit On

Imports Braretix.Gpl.Model.Configuration.ShortStack.ViewModel
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.ShortStack.Configuration.ViewModel

    Public Class ShortStackDynamicUIFormatLinkCustomizationHandler
        Inherits DynamicUICustomizationHandler


        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

#Region "Control customization"

        ''' <summary>
        ''' Only the format shown for a ShortStack resource gets the "Configure..." link.
        ''' </summary>
        Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As Network.Win.PropertyEditor) As Boolean
            ' TryCast yields Nothing for other owner types, so the reference comparison is only
            ' reached for ShortStack resources.
            Dim resource = TryCast(prop.Owner, ShortStackResourceViewModel)
            Return resource IsNot Nothing AndAlso prop Is resource.ReportableFormat
        End Function

        Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As Network.Win.PropertyEditor)
            If MyBase.NotifyPropertyEditorCustomizing(prop, editor) Then
                ' Safe only because CanCustomizePropertyEditor accepted this property; another
                ' owner type would throw InvalidCastException.
                Dim resource = CType(prop.Owner, ShortStackResourceViewModel)
                Dim linkResource = New LinkLabel With {.AutoSize = True, .Cursor = Cursors.Hand, .Text = "Configure...", .Font = New Drawing.Font("Tahoma", 8), .LinkColor = Drawing.Color.CornflowerBlue, .Enabled = True}
                ' The click handler captures both the resource and the property, because
                ' EditResourceFormat attaches its warnings to this property.
                AddHandler linkResource.Click, Sub(ByVal clickSender As Object, ByVal clickEvent As EventArgs)
                                                   EditResourceFormat(resource, prop)
                                               End Sub
                editor.ExtraControls.Add(linkResource)
            End If
        End Sub

        Private Sub EditResourceFormat(ByVal resource As ShortStackResourceViewModel, ByVal prop As ObjectProperty)
            Dim isBooleanOnly = IsOnlyBoolean(resource)

            ' suspend event
            Me.DynamicUIControl.TreeManager.SuspendMultipleSelectionReplicatePropertyChange()
            ' The Finally block resumes replication even if the format editor or the replication
            ' throws, so suspend and resume always stay paired.
            Try
                ' Replication and warnings happen only when the helper returns True; otherwise the
                ' other containers keep their formats.
                If ShortStackChangeResourceFormatHelper.EditResourceFormat(CType(Me.DynamicUIControl.TreeManager, Common.Configuration.ObjectTree.DisplayableResourceManager).Application, resource.ModelResource, isBooleanOnly) Then
                    Dim failedObjects = ReplcateResourceFormatChanged(resource)
                    ' Display error messages for containers
                    Me.DynamicUIControl.TreeManager.SetWarningMessage(prop, failedObjects)
                End If
            Finally
                Me.DynamicUIControl.TreeManager.ResumeMultipleSelectionReplicatePropertyChange()
            End Try
        End Sub

        Private Function IsOnlyBoolean(resource As ShortStackResourceViewModel) As Boolean

            ' For a multiple selection the answer covers every container and ignores the resource
            ' argument. A single container that lacks ISpecialResourceFormatEdit, or is not
            ' boolean-only, makes the result False; for example, two boolean-only containers plus
            ' one plain resource give False. An empty selection gives True.
            Dim multipleVM = TryCast(Me.DynamicUIControl, ShortStackMultiplePropertyContainerConfiguration)
            If multipleVM IsNot Nothing Then
                For Each item In multipleVM.PropertyContainers
                    Dim special = TryCast(item, ISpecialResourceFormatEdit)
                    If special Is Nothing OrElse Not special.IsBooleanOnly Then
                        Return False
                    End If
                Next
                Return True
            End If

            ' A single resource counts as boolean-only only if it implements the interface and
            ' reports IsBooleanOnly.
            Dim singleVM = TryCast(resource, ISpecialResourceFormatEdit)
            Return (singleVM IsNot Nothing) AndAlso singleVM.IsBooleanOnly

        End Function

        ''' <summary>
        ''' Returns an empty dictionary unless the control is a
        ''' ShortStackMultiplePropertyContainerConfiguration, since only a multiple selection is
        ''' replicated.
        ''' </summary>
        Private Function ReplcateResourceFormatChanged(ByVal resourceSource As ShortStackResourceViewModel) As Dictionary(Of IObjectPropertyContainer, Exception)
            Dim failedObjects = New Dictionary(Of IObjectPropertyContainer, Exception)
            Dim multiple = TryCast(Me.DynamicUIControl, ShortStackMultiplePropertyContainerConfiguration)
            If multiple IsNot Nothing Then
                Dim resourceFormat = resourceSource.ModelResource.ResourceFormat
                ' A missing format or a BooleanFormat is acceptable to every container, including
                ' those that are boolean-only.
                Dim isBooleanDefault = (resourceFormat Is Nothing OrElse TypeOf resourceSource.ModelResource.ResourceFormat Is Model.Shapes.Blocks.BooleanFormat)
                For Each objItem In multiple.PropertyContainers
                    Dim itemVM = TryCast(objItem, ShortStackResourceViewModel)
                    ' A container takes the format when the source format is boolean-like or the
                    ' container is not boolean-only. For example, an integer format skips a
                    ' boolean-only container, which then gets the "Supports only boolean format."
                    ' error instead.
                    If itemVM IsNot Nothing AndAlso (isBooleanDefault OrElse Not TypeOf itemVM Is ISpecialResourceFormatEdit OrElse Not CType(itemVM, ISpecialResourceFormatEdit).IsBooleanOnly) Then
                        Try
                            ' Each container gets its own clone, so the model resources never
                            ' share one format object; Nothing is copied as Nothing.
                            itemVM.ModelResource.ResourceFormat = If(resourceFormat IsNot Nothing, resourceFormat.Clone(), Nothing)
                        Catch ex As Exception
                            ' A setter failure is recorded against that container, and the loop
                            ' carries on with the rest.
                            failedObjects.Item(itemVM) = ex
                        End Try
                    ElseIf TypeOf objItem Is ShortStackResourceViewModel Then
                        failedObjects.Item(CType(objItem, ShortStackResourceViewModel)) = New Exception("Supports only boolean format.")
                    End If
                Next
            End If
            Return failedObjects
        End Function

#End Region
    End Class
End Namespace
