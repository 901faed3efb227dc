Imports NLog

Namespace Rules

  ''' <summary>
  ''' Represents the ambient context in which the Rule engine runs.
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class RuleContext

#Region " Fields "

    ' The RuleManager in which the rule context runs.
    Private m_Manager As RuleManager

#End Region

#Region " Methods "

#Region " Properties "

    ''' <summary>
    ''' Gets the rule manager in which the rule context runs.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Manager() As RuleManager
      Get
        Return m_Manager
      End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' The manager is fixed at construction and has no setter. The same context is passed to every
    ''' rule during one Run.
    ''' </summary>
    Protected Sub New(ByVal manager As RuleManager)
      Me.m_Manager = manager
    End Sub

#End Region

#End Region

  End Class

End Namespace
