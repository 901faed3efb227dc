' Keeps a ScalingHelper for the factor of the latest ScaleControl call, starting at 1 by 1; each
' call replaces the helper rather than combining factors, and derived forms read it through
' IScalableControl.
Imports Braretix.Win.Controls

Namespace Forms
Public Class ScalableForm
    Inherits Form
    Implements IScalableControl

    Protected ReadOnly Property ScalingHelper() As ScalingHelper Implements IScalableControl.ScalingHelper
        Get
            Return m_ScalingHelper
        End Get
    End Property
    Private m_ScalingHelper As New ScalingHelper(New SizeF(1, 1))

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        MyBase.ScaleControl(factor, specified)
        m_ScalingHelper = New ScalingHelper(factor)
    End Sub
End Class
End Namespace
