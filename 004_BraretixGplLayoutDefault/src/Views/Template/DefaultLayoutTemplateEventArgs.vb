' Event argument types that hand a DefaultLayoutTemplate to event handlers. The measurement-system
' variant adds the previous and the new MeasurementSystem values so a handler can compare them.
' Every value is set only in a constructor and exposed through read-only properties, so the
' arguments cannot change after they are raised.
Imports Braretix.Network.Data

Namespace Views.Template

    Public Class LayoutTemplateEventArgs

        Private m_LayoutTemplate As DefaultLayoutTemplate

        Public ReadOnly Property LayoutTemplate As DefaultLayoutTemplate
            Get
                Return Me.m_LayoutTemplate
            End Get
        End Property

        Public Sub New(ByVal layoutTemplate As DefaultLayoutTemplate)
            MyBase.New()
            Me.m_LayoutTemplate = layoutTemplate
        End Sub

    End Class

    Public Class LayoutTemplateMeasurementSystemEventArgs
        Inherits LayoutTemplateEventArgs

        Private m_OldMeasurementSystem As MeasurementSystem?
        Private m_NewMeasurementSystem As MeasurementSystem?

        Public ReadOnly Property OldMeasurementSystem As MeasurementSystem?
            Get
                Return Me.m_OldMeasurementSystem
            End Get
        End Property

        Public ReadOnly Property NewMeasurementSystem As MeasurementSystem?
            Get
                Return Me.m_NewMeasurementSystem
            End Get
        End Property

        ''' <summary>
        ''' Either measurement value may be Nothing because both are nullable, so handlers must
        ''' allow for a missing old or new system. The template is passed to the base constructor
        ''' unchanged.
        ''' </summary>
        Public Sub New(layoutTemplate As DefaultLayoutTemplate, oldMeasurementSystem As MeasurementSystem?, newMeasurementSystem As MeasurementSystem?)
            MyBase.new(layoutTemplate)
            Me.m_OldMeasurementSystem = oldMeasurementSystem
            Me.m_NewMeasurementSystem = newMeasurementSystem
        End Sub

    End Class

End Namespace
