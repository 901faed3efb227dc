Namespace Rules

  ''' <summary>
  ''' Each output points to its parent's output, forming a chain from a child rule up to a top-level
  ''' rule. A top-level output has Nothing as its parent.
  ''' </summary>
  Public Class RuleOutput

#Region " Fields "

    Private m_ParentRuleOutput As RuleOutput
    Private m_Rule As Rule

#End Region

#Region " Methods "

#Region " Properties "

    Public ReadOnly Property ParentRuleOutput() As RuleOutput
      Get
        Return Me.m_ParentRuleOutput
      End Get
    End Property

    Public ReadOnly Property Rule() As Rule
      Get
        Return Me.m_Rule
      End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Creates a RuleOutput that represents the output of a rule run by a Rule.
    ''' </summary>
    ''' <param name="rule">The rule that produced this ouput.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal rule As Rule)
      ' Used for top-level outputs, which have no parent.
      Me.New(rule, Nothing)
    End Sub

    ''' <summary>
    ''' Creates a RuleOutput that represents the output of a rule run by a Rule.
    ''' </summary>
    ''' <param name="rule">The rule that produced this output.</param>
    ''' <param name="parentRuleOutput">The output of the parent rule.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal rule As Rule, ByVal parentRuleOutput As RuleOutput)
      m_Rule = rule
      m_ParentRuleOutput = parentRuleOutput
    End Sub

#End Region

#End Region

  End Class

End Namespace
