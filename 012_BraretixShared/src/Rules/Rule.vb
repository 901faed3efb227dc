' Rules are built as a tree from XML: each constructor reads its own attributes and creates one
' child rule per child element through the manager, which recurses down the document. Run first
' tests the activeWhen expression against the manager's options; when it fails, the rule and its
' whole subtree are skipped. Otherwise the subclass's InternalRun makes the output, and each child
' runs with that output as its parent, so outputs chain upward toward the top rule.
Imports System.Collections.Generic

Imports System.Xml
Imports System.Text.RegularExpressions

Namespace Rules

  ''' <summary>
  ''' Base class for all Rules.
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class Rule

#Region " Fields "

    Private m_Name As String
    Private m_Manager As RuleManager
    Private m_ChildrenRules As New List(Of Rule)

    ' Conditions on the rule
    Private m_ContextCondition As String
    Private m_ObjectCondition As String
    Private m_ActiveWhen As String

#End Region

#Region " Properties "

    Public Property Name() As String
      Get
        Return m_Name
      End Get
      Set(ByVal value As String)
        m_Name = value
      End Set
    End Property

    Public ReadOnly Property Manager() As RuleManager
      Get
        Return Me.m_Manager
      End Get
    End Property

    Public ReadOnly Property ChildrenRules() As List(Of Rule)
      Get
        Return m_ChildrenRules
      End Get
    End Property

    Public Property ObjectCondition() As String
      Get
        Return m_ObjectCondition
      End Get
      Set(ByVal value As String)
        m_ObjectCondition = value
      End Set
    End Property

    Public Property ActiveWhen() As String
      Get
        Return m_ActiveWhen
      End Get
      Set(ByVal value As String)
        m_ActiveWhen = value
      End Set
    End Property

#End Region

#Region " Methods "

    Protected Sub New(ByVal manager As RuleManager)
      m_Manager = manager
    End Sub

    Protected Sub New(ByVal manager As RuleManager, xmlNode As XmlNode)
      m_Manager = manager
      m_Name = Xml.XmlTools.GetAttributeValue("name", xmlNode, String.Empty)
      m_ContextCondition = Xml.XmlTools.GetAttributeValue("contextCondition", xmlNode)
      m_ObjectCondition = Xml.XmlTools.GetAttributeValue("condition", xmlNode)
      m_ActiveWhen = Xml.XmlTools.GetAttributeValue("activeWhen", xmlNode)
      For Each childRuleNode As XmlNode In xmlNode.SelectNodes("child::*")
        ' The element name selects the registered rule type (case ignored, optional "rule"
        ' suffix); an unregistered name throws NotImplementedException and aborts the whole load.
        ChildrenRules.Add(DirectCast(Manager.CreateRuleFromType(childRuleNode.Name, childRuleNode), Rule))
      Next
    End Sub

    Protected MustOverride Function InternalRun(ByVal context As RuleContext, ByVal parentOutput As RuleOutput) As RuleOutput

    Public Overridable Function Run(ByVal context As RuleContext, ByVal parentOutput As RuleOutput) As RuleOutput
      If Not EvaluateActiveConditions() Then
        ' An inactive rule skips InternalRun and every child, and returns a bare output that only
        ' links this rule to the parent output.
        Return New RuleOutput(Me, parentOutput)
      End If

      Dim output As RuleOutput = InternalRun(context, parentOutput)
      For Each childRule As Rule In ChildrenRules
        ' Each child's returned output is dropped here; this rule returns only its own output.
        childRule.Run(context, output)
      Next
      Return output
    End Function

    Protected Function EvaluateConditionOnObject(ByVal obj As Object, ByVal condition As String) As Boolean
      If String.IsNullOrEmpty(condition) Then
        Return True
      End If
      Return CBool(Tools.ObjectTools.IsFilterFits(obj, condition))
    End Function

    Protected Function EvaluateActiveConditions() As Boolean
      If String.IsNullOrEmpty(ActiveWhen) Then
        Return True
      End If

      ' Each $Name token becomes an option lookup, so "$Verbose And $Depth > 2" turns into
      ' GetOption("Verbose").Value And GetOption("Depth").Value > 2, which is then evaluated
      ' against the manager, where GetOption matches names ignoring case.
      Dim filter As String = Regex.Replace(ActiveWhen, "\$(?<OptionName>\w+)", "GetOption(""${OptionName}"").Value")

      Return CBool(Tools.ObjectTools.IsFilterFits(Manager, filter))
    End Function

#End Region

  End Class

End Namespace
