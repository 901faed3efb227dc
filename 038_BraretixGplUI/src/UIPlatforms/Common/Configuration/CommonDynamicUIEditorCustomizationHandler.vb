Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree

Namespace UIPlatforms.Common.Configuration
    Public MustInherit Class CommonDynamicUIEditorCustomizationHandler
        Inherits DynamicUIEditorCustomizationHandler

#Region " Properties "
        ''' <summary>
        ''' Gets the current GPL application object.
        ''' </summary>
        Public ReadOnly Property Application As GplApplication
            Get
                ' A CommonPropertyContainerDynamicUI supplies its own application. Otherwise the
                ' tree manager is used when it is a DisplayableResourceManager. If the control is
                ' Nothing, TypeOf is False and the ElseIf guard also fails.
                If TypeOf (MyBase.DynamicUIControl) Is CommonPropertyContainerDynamicUI Then
                    Return DirectCast(MyBase.DynamicUIControl, CommonPropertyContainerDynamicUI).Application
                ElseIf MyBase.DynamicUIControl IsNot Nothing AndAlso TypeOf (MyBase.DynamicUIControl.TreeManager) Is DisplayableResourceManager Then
                    Return DirectCast(MyBase.DynamicUIControl.TreeManager, DisplayableResourceManager).Application
                End If

                ' Neither source matched, so callers must be prepared for Nothing.
                Return Nothing
            End Get
        End Property


#End Region

#Region " Constructor "

        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Adds a configuration icon beside each customized editor and keeps the icon's error message
    ''' current. Subclasses supply the validation and the click response.
    ''' </summary>
    Public MustInherit Class CommonDynamicUIEditorConfigurationIconCustomizationHandler
        Inherits CommonDynamicUIEditorCustomizationHandler

#Region " Subclasses / Structures "

        ''' <summary>
        ''' Common editor customization info to add the configuration icon of the shape beside the value editor.
        ''' </summary>
        Protected Class CommonEditorCustomizationInfo
            Inherits DynamicUIEditorCustomizationInfo

            ''' <summary>
            ''' Gets or sets the configuration icon.
            ''' </summary>
            Public Property Icon As CommonConfigurationIcon

        End Class

#End Region

#Region " Events Handlers "

        ''' <summary>
        ''' Evaluates the error state of each customized editor.
        ''' </summary>
        Protected Overridable Sub OnEvaluateChildErrors(ByVal sender As Object, ByVal e As EventArgs)
            ' Every stored info must be a CommonEditorCustomizationInfo, or the DirectCast throws.
            For Each current As KeyValuePair(Of PropertyEditor, DynamicUIEditorCustomizationInfo) In MyBase.EditorCustomizationInfos
                EvaluateCustomizedEditorError(current.Key, DirectCast(current.Value, CommonEditorCustomizationInfo))
            Next
        End Sub

        ''' <summary>
        ''' Response to the click on the configuration button.
        ''' </summary>
        Protected MustOverride Sub OnConfigurationIconClick(ByVal icon As CommonConfigurationIcon)


#End Region

#Region " Methods "

        ''' <summary>
        ''' Evaluates the customized editor and set it into error if any. Returns true if an error is set, false otherwise.
        ''' </summary>
        Protected Overridable Function EvaluateCustomizedEditorError(ByVal editor As PropertyEditor, ByVal editorCustomizationInfo As CommonEditorCustomizationInfo) As Boolean
            ' An info without an icon has no error to show.
            If editorCustomizationInfo.Icon Is Nothing Then
                Return False
            End If
            editorCustomizationInfo.Icon.ErrorMessage = Me.GetConfigurationIconErrorMessage(editorCustomizationInfo.Icon)
            Return Not String.IsNullOrEmpty(editorCustomizationInfo.Icon.ErrorMessage)
        End Function

        ''' <summary>
        ''' Adds the icon to the extra controls.
        ''' </summary>
        Protected Overrides Sub InternalAddEditorCustomization(ByVal editor As PropertyEditor, ByVal customizationInfo As DynamicUIEditorCustomizationInfo)
            ' The base registration runs first. An info without an icon is registered but adds no
            ' extra control.
            MyBase.InternalAddEditorCustomization(editor, customizationInfo)
            If DirectCast(customizationInfo, CommonEditorCustomizationInfo).Icon IsNot Nothing Then
                editor.ExtraControls.Add(DirectCast(customizationInfo, CommonEditorCustomizationInfo).Icon)
            End If
        End Sub

        ''' <summary>
        ''' Creates a configuration icon with the given tag.
        ''' </summary>
        Protected Overridable Function CreateConfigurationIcon(ByVal tag As Object) As CommonConfigurationIcon
            Dim result As New CommonConfigurationIcon()
            result.Tag = tag
            ' The icon resolves its services through the tree manager.
            result.ServiceProvider = MyBase.DynamicUIControl.TreeManager
            ' The error is computed at creation, so the icon shows its state before the first
            ' EvaluateChildErrors event.
            result.ErrorMessage = Me.GetConfigurationIconErrorMessage(result)

            AddHandler result.Click, Sub(s, e)
                                         result.Focus()
                                         Me.OnConfigurationIconClick(result)
                                     End Sub

            ' If the state on the icon change, update its error state.
            AddHandler result.EnabledChanged, Sub(s, e)
                                                  ' The icon is re-validated only when it becomes
                                                  ' enabled. Disabling it keeps the last message.
                                                  If DirectCast(s, CommonConfigurationIcon).Enabled Then
                                                      result.ErrorMessage = Me.GetConfigurationIconErrorMessage(result)
                                                  End If
                                              End Sub

            Return result
        End Function

        ''' <summary>
        ''' Returns the icon error message. Returns an empty string if no error.
        ''' </summary>
        Protected Function GetConfigurationIconErrorMessage(ByVal icon As CommonConfigurationIcon) As String
            ' Validation reports failure by throwing. The message of any exception becomes the
            ' error text and nothing propagates. An empty string means valid.
            Dim errorMessage As String = String.Empty
            Try
                Me.ValidateConfigurationIcon(icon)
            Catch ex As Exception
                errorMessage = ex.Message
            End Try

            Return errorMessage
        End Function

        ''' <summary>
        ''' Validates the shape configuration icon. Throws an exception if invalid.
        ''' </summary>
        Protected MustOverride Sub ValidateConfigurationIcon(ByVal icon As CommonConfigurationIcon)

#End Region

#Region " Constructor "

        Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
            ' This subscription keeps the handler reachable from the control until Dispose removes
            ' it.
            AddHandler dynamicUIControl.EvaluateChildErrors, AddressOf Me.OnEvaluateChildErrors
        End Sub

        Public Overrides Sub Dispose()
            ' The IsDisposed guard makes repeated Dispose calls do nothing, so the handler is
            ' removed only once.
            If Not MyBase.IsDisposed Then
                RemoveHandler MyBase.DynamicUIControl.EvaluateChildErrors, AddressOf Me.OnEvaluateChildErrors
                MyBase.Dispose()
            End If
        End Sub

#End Region

    End Class

End Namespace
