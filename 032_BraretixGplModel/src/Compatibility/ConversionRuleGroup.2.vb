Imports Braretix.Gpl.Model.Platforms

Namespace Compatibility

    ''' <summary>
    '''Rule that can group conversion rules.
    ''' </summary>
    Public Class ConversionRuleGroup
        Inherits ProjectConversionRule

#Region "Methods"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Runs the group rule
        ''' </summary>
        ''' <param name="project"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
            'There is nothing to do here. The rule does not evaluate its children.
            Return New ConversionRuleOutput(Me, parentOutput)
        End Function

#End Region


    End Class

End Namespace
