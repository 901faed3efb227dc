Imports System.Windows.Forms
Imports System.Drawing


Namespace Controls
    ''' <summary>
    ''' Defines a control that can be used to implement the notion of 
    ''' Ambient Properties.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ScalableUserControl
        Inherits System.Windows.Forms.UserControl
        Implements IScalableControl

        Private m_ScalingHelper As New ScalingHelper(New SizeF(1, 1))

        Public ReadOnly Property ScalingHelper() As ScalingHelper Implements IScalableControl.ScalingHelper
            Get
                Return m_ScalingHelper
            End Get
        End Property

        ''' <summary>
        ''' The helper holds only the latest factor and is not multiplied with earlier ones. It
        ''' stays (1, 1) until the first scaling.
        ''' </summary>
        Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
            MyBase.ScaleControl(factor, specified)
            m_ScalingHelper = New ScalingHelper(factor)
        End Sub
    End Class
End Namespace
