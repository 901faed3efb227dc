Namespace Configuration
    ''' <summary>
    ''' Obsolete value replacement attribute.
    ''' </summary>
    ''' <remarks>
    ''' Usage of this attribute should be extremely rare and is only needed to ensure within the forward engineering mode that
    ''' the most accurate and up to date up graded value will be uploaded returning to the appropriate "default" value.  
    ''' </remarks>
    <AttributeUsage(AttributeTargets.All)>
    Public Class ObsoleteValueReplacementAttribute
        Inherits Attribute

        Private m_ReplacementValue As Object
        Public ReadOnly Property ReplacementValue As Object
            Get
                Return Me.m_ReplacementValue
            End Get
        End Property

        ''' <summary>
        ''' Any object can be the replacement, including Nothing, and the attribute can be applied
        ''' to any target.
        ''' </summary>
        Public Sub New(replacementValue As Object)
            Me.m_ReplacementValue = replacementValue
        End Sub
    End Class
End Namespace
