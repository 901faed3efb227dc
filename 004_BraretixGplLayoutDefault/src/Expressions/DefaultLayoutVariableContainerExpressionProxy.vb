Imports Braretix.Gpl.Model.Configuration.Variables

Namespace Expressions

  ''' <summary>
  ''' Gives scripts the project variables under "Variables.". Each member is one part of a
  ''' variable's dotted full name: a whole full name reads and writes the variable's value, a
  ''' leading part gives the proxy of the names below it. Jint reaches the members through the
  ''' indexer.
  ''' </summary>
  Public Class DefaultLayoutVariableContainerExpressionProxy

    Private m_VariableManager As VariableManager
    Private m_Prefix As String

    Public Sub New(variableManager As VariableManager)
      Me.New(variableManager, String.Empty)
    End Sub

    Private Sub New(variableManager As VariableManager, prefix As String)
      m_VariableManager = variableManager
      m_Prefix = prefix
    End Sub

    Default Public Property Item(name As String) As Object
      Get
        Dim fullName As String = m_Prefix & name
        Dim var As Variable = m_VariableManager.GetVariable(fullName)
        If var IsNot Nothing Then
          Return var.Value.Value
        End If

        If Not m_VariableManager.GetVariables(Of Variable)().Any(Function(v) v.FullName.Value.StartsWith(fullName & ".")) Then
          Throw New KeyNotFoundException($"Variable '{fullName}' was not found.")
        End If
        Return New DefaultLayoutVariableContainerExpressionProxy(m_VariableManager, fullName & ".")
      End Get
      Set(value As Object)
        Dim var As Variable = m_VariableManager.GetVariable(m_Prefix & name)
        If var Is Nothing Then
          Throw New KeyNotFoundException($"Variable '{m_Prefix & name}' was not found.")
        End If
        var.Value.Value = value
      End Set
    End Property

  End Class

End Namespace
