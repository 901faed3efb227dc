' Tree node for a ShortStack hardware input that checks the input's network variable type against
' its signal interpretation when changed data is saved. Each interpretation (Digital,
' SetpointOffset, Thermistor) maps to a short list of allowed type names and a wider list of
' selectable ones. If the current type is not allowed, the node is selected and a type selector
' dialog lets the user choose. The choice is applied through the ShortStack UI platform, and then
' the base save runs.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Data.Lon
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Data
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration.ShortStack

Namespace UIPlatforms.ShortStack
    Public Class ShortStackHardwareInputDisplayableResource
        Inherits ShortStackDisplayableResource

#Region "Constructor"

        Public Sub New(parent As Braretix.Network.Win.ObjectTree.IDisplayableObject, resource As AdvancedConfigurableResource)
            MyBase.New(parent, resource)
        End Sub

#End Region

#Region "Save"

        Public Overrides Sub SaveChanges(recursive As Boolean)
            ' The type check runs before MyBase.SaveChanges and only when something changed; the
            ' base save runs either way.
            If HasChanged() Then
                AssignNewTypeFromSignalInterpretation(CType(Resource, ShortStackHardwareInputResource))
            End If
            MyBase.SaveChanges(recursive)
        End Sub
#End Region

#Region "Type Management"

        Private Sub AssignNewTypeFromSignalInterpretation(resource As ShortStackHardwareInputResource)
            Dim allowedTypeNames As New List(Of String)()
            Dim possibleTypeNames As New List(Of String)()
            ' For example, with Thermistor and a current type of SNVT_temp_f the method returns
            ' without a dialog. With SNVT_count_inc, which is only selectable, the dialog opens
            ' and offers the four Thermistor names.
            Select Case resource.SignalInterpretation.Value
                Case InputSignalInterpretation.Digital
                    allowedTypeNames.AddRange(New String() {"SNVT_switch"})
                    possibleTypeNames.AddRange(New String() {"SNVT_switch", "SNVT_count_inc", "SNVT_count_inc_f"})
                Case InputSignalInterpretation.SetpointOffset
                    allowedTypeNames.AddRange(New String() {"SNVT_temp_diff_p"})
                    possibleTypeNames.AddRange(New String() {"SNVT_temp_diff_p", "SNVT_count_inc", "SNVT_count_inc_f"})
                Case InputSignalInterpretation.Thermistor
                    allowedTypeNames.AddRange(New String() {"SNVT_temp_p", "SNVT_temp_f"})
                    possibleTypeNames.AddRange(New String() {"SNVT_temp_p", "SNVT_temp_f", "SNVT_count_inc", "SNVT_count_inc_f"})
                Case Else
                    ' Any other interpretation leaves the type alone and does not select the node.
                    Return
            End Select

            ' Selection is requested before the allowed-type check, so the node is selected even
            ' when no dialog follows.
            TreeManager.RequestSelection(New IDisplayableObject() {Me})

            ' A resource without a Format gives an empty name, which matches no allowed name, so
            ' the dialog always opens in that case.
            Dim currentTypeName As String = String.Empty
            If resource.Format IsNot Nothing Then
                currentTypeName = resource.Format.TypeName
            End If

            For Each typeName As String In allowedTypeNames

                If String.Equals(typeName, currentTypeName) Then
                    Return
                End If
            Next
            Using form = New NvTypeSelector()
                ' The owner is the form hosting the current display control, or the application
                ' main form when no control is shown.
                form.Owner = (If(CurrentDisplayControl IsNot Nothing, CurrentDisplayControl.FindForm(), DirectCast(TreeManager, DisplayableResourceManager).Application.MainForm))
                form.CurrentTypeName = currentTypeName
                form.AllowedTypes = possibleTypeNames
                ' Cancelling the dialog leaves the type and format unchanged.
                If form.ShowDialog() = DialogResult.OK Then
                    DirectCast(DirectCast(TreeManager, DisplayableResourceManager).Application.UIPlatform, ShortStackUIPlatform).ChangeNetworkVariableType(resource, New TypeFormatInfo(form.SelectedTypeName))
                    ' Any Digital choice, including the counter types, also switches the resource
                    ' to a boolean format.
                    If resource.SignalInterpretation.Value = InputSignalInterpretation.Digital Then
                        Me.Resource.ResourceFormat = New Model.Shapes.Blocks.BooleanFormat
                    End If
                End If
            End Using

        End Sub

#End Region
    End Class
End Namespace
