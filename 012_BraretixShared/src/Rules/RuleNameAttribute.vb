Imports System

Namespace Rules

  ''' <summary>
  ''' When marked on Rule, this attribute indicates the name with which to register the rule in the Rule engine.
  ''' </summary>
  ''' <remarks></remarks>
  <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
  Public Class RuleNameAttribute
    Inherits System.Attribute

#Region " Fields "

    ''' <summary>
    ''' The registered key is lower-cased and loses a trailing "rule", so RuleName("CopyRule") is
    ''' looked up as "copy". Only one name is allowed per class.
    ''' </summary>
    Private m_RuleName As String

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the name of the rule.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property RuleName() As String
      Get
        Return Me.m_RuleName
      End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Creates an instance of the RuleNameAttribute with a specific name.
    ''' </summary>
    ''' <param name="ruleName">The name of the rule.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ruleName As String)
      Me.m_RuleName = ruleName
    End Sub

#End Region

  End Class

End Namespace
