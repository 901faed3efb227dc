' Opens a modal format editor for one ShortStack resource and writes the result back into the
' resource. On OK, a returned format is cloned into the resource and added to the recent formats,
' and a Nothing result clears the resource's format.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.UI.UIPlatforms.Formats

Namespace UIPlatforms.ShortStack
Friend Class ShortStackChangeResourceFormatHelper

    Public Shared Function EditResourceFormat( application As GplApplication, resource As ShortStackResource, isBooleanOnly As Boolean ) As Boolean
        Dim hasChanged As Boolean
        Dim format As PortFormat = resource.ResourceFormat

        Using dialog As New FormatCreator()
            If isBooleanOnly Then
                dialog.FormatTypes=New List(Of Type)() From{GetType(Braretix.Gpl.UI.UIPlatforms.Formats.NumericValueFormat),GetType(Braretix.Gpl.UI.UIPlatforms.Formats.BooleanFormat)}
                ' Only the model's BooleanFormat is kept here, so any other current format is
                ' dropped and the editor opens with Nothing.
                If (Not TypeOf format Is Braretix.Gpl.Model.Shapes.Blocks.BooleanFormat) Then
                    format = Nothing
                End If
            End If

            dialog.Text = resource.Name & " Format Editor"
            dialog.Application = application
            dialog.Format = format
            dialog.ShowDialog()
            If dialog.DialogResult = DialogResult.OK Then
                ' Any OK result counts as a change, even when the same format is confirmed
                ' unchanged.
                hasChanged = True

                If dialog.Format IsNot Nothing Then
                    ' The clone is assigned before the dialog is disposed at End Using.
                    resource.ResourceFormat = dialog.Format.Clone()
                    dialog.RecentFormatHelper.AddToRecentFormats( dialog.Format )
                Else
                    resource.ResourceFormat = Nothing
                End If
            End If
        End Using

        Return hasChanged
    End Function
End Class
End Namespace
