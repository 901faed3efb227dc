' Event data carrying one condition to handlers; the condition is fixed in the constructor,
' exposed read-only and never checked for Nothing.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Configuration.Common

    ''' <summary>
    ''' Class containing information for events of conditions.
    ''' </summary>
    Public Class SmartVueConditionEventArgs
        Inherits EventArgs

        Private m_Condition As SmartVueCondition


        Public ReadOnly Property Condition As SmartVueCondition
            Get
                Return Me.m_Condition
            End Get
        End Property


        Public Sub New(ByVal condition As SmartVueCondition)
            Me.m_Condition = condition
        End Sub
    End Class
End Namespace
