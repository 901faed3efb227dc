' Presents the start and end times of a wrapped Infragistics Appointment as two properties for a
' property grid, listed under the "Misc" category. Reads and writes pass straight through to that
' appointment, so an edit changes it at once.
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinSchedule

Namespace UI

    Public Class AppointmentProperties(Of T As {IComparable, IFormattable, IConvertible, IComparable(Of T), IEquatable(Of T)})

#Region "Members"

        ''' <summary>
        ''' The only state here; neither property keeps its own copy of the times.
        ''' </summary>
        Private m_Appoitment As Appointment

#End Region

#Region "Properties"

        <CategoryAttribute("Misc"),
        DescriptionAttribute("The start of the time range")>
        Public Property StartDateTime As DateTime
            Get
                Return Me.m_Appoitment.StartDateTime
            End Get
            Set(ByVal value As DateTime)
                Me.m_Appoitment.StartDateTime = value
            End Set
        End Property

        <CategoryAttribute("Misc"),
        DescriptionAttribute("The end of the time range")>
        Public Property EndDateTime As DateTime
            Get
                Return Me.m_Appoitment.EndDateTime
            End Get
            Set(ByVal value As DateTime)
                Me.m_Appoitment.EndDateTime = value
            End Set
        End Property

#End Region

    End Class

End Namespace
