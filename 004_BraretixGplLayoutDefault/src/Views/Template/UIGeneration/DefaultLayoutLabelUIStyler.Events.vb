Imports Braretix.Network.Win.UIGeneration

Namespace Views.Template.UIGeneration

    Partial Class DefaultLayoutLabelUIStyler

        ''' <summary>
        ''' Raised once a named group got its header panel, so the container can hook the panel.
        ''' </summary>
        Public Event GroupStyled(sender As Object, e As PropertyGroupStyledEventArgs)

        Protected Sub NotifyGroupStyled(e As PropertyGroupStyledEventArgs)
            RaiseEvent GroupStyled(Me, e)
        End Sub

    End Class

End Namespace
