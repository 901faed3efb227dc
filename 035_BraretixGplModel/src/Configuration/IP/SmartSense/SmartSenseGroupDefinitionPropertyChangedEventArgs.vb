' Property-change event arguments that also carry the group definition whose property changed.
' SmartSenseGroupDefinitionHolder reads GroupDefinition from them to check whether the changed
' root property is that definition's Name. It also uses it to test the definition's type relevance
' and whether its index is the selected one.
Imports Braretix.Shared.Properties

Namespace Configuration.IP.SmartSense
    Public Class SmartSenseGroupDefinitionPropertyChangedEventArgs
        Inherits PropertyValueChangedEventArgs

#Region " Properties "

#Region " GroupDefinition Property Name "

        ''' <summary>
        ''' Set only by the constructors, which store the given reference without checking for
        ''' Nothing.
        ''' </summary>
        Private m_GroupDefinition As SmartSenseGroupDefinition

        Public ReadOnly Property GroupDefinition As SmartSenseGroupDefinition
            Get
                Return Me.m_GroupDefinition
            End Get
        End Property

#End Region

#End Region

#Region " Constructors "

        Public Sub New(ByVal groupDefinition As SmartSenseGroupDefinition, ByVal prop As ObjectProperty, ByVal oldValue As Object, ByVal newValue As Object)
            MyBase.New(prop, oldValue, newValue)

            Me.m_GroupDefinition = groupDefinition
        End Sub

        ''' <summary>
        ''' Overload that also passes a source event to the base constructor. The group definition
        ''' is stored the same way as in the simpler form.
        ''' </summary>
        Public Sub New(ByVal groupDefinition As SmartSenseGroupDefinition, ByVal prop As ObjectProperty, ByVal sourceEvent As PropertyValueChangedEventArgs, ByVal oldValue As Object, ByVal newValue As Object)
            MyBase.New(prop, sourceEvent, oldValue, newValue)

            Me.m_GroupDefinition = groupDefinition
        End Sub

#End Region

    End Class

End Namespace
