Namespace Compatibility

    ''' -----------------------------------------------------------------------------
    ''' Class:	RuleNameAttribute
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Name of the rule to be used in the rules file.
    ''' </summary>
    ''' <remarks>
    ''' By default, when reading a rule in the rules file, the system looks for rules
    ''' in the same assembly (Braretix.Gpl.Model) using the node name to locate the specific class.
    ''' By default, the node name used should be named exactly as the type name, but is should be 
    ''' possible to change this name.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
    Public Class RuleNameAttribute
        Inherits Attribute

        Private m_RuleName As String

#Region "Methods"
        Public Sub New(ByVal ruleName As String)
            MyBase.New()
            ' RegisterRule lower-cases this name and strips a trailing "rule", so "MyRule" and
            ' "my" register under the same key.
            Me.m_RuleName = ruleName
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property RuleName() As String
            Get
                Return Me.m_RuleName
            End Get
        End Property
#End Region

    End Class

End Namespace
