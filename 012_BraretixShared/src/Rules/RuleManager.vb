Imports System.Collections.Generic
Imports System.IO
Imports System.Xml

Namespace Rules
''' <summary>
''' Represents the object that manages rules.
''' </summary>
''' <remarks></remarks>
Public Class RuleManager

  ''' <summary>
  ''' The keys are lower-case rule names with any trailing "rule" removed, so "FolderRule" is stored
  ''' as "folder".
  ''' </summary>
  Private m_RuleTypes As Dictionary(Of String, System.Type)
  Private m_Rules As List(Of Rule)
  Private m_Options As List(Of RuleOption)

  ''' <summary>
  ''' Gets the rules to load.
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property Rules() As List(Of Rule)
    Get
      Return m_Rules
    End Get
  End Property

  ''' <summary>
  ''' Gets the options of the rule manager.
  ''' </summary>
  ''' <value></value>
  ''' <remarks></remarks>
  Public ReadOnly Property Options() As List(Of RuleOption)
    Get
      Return m_Options
    End Get
  End Property

#Region " Methods "

#Region " Constructors "

  Public Sub New()
    m_RuleTypes = New Dictionary(Of String, System.Type)
    m_Rules = New List(Of Rule)
    m_Options = New List(Of RuleOption)

    ' Only rule types in this library are registered automatically. Rules from other assemblies
    ' need RegisterAssembly or RegisterRule.
    RegisterAssembly(System.Reflection.Assembly.GetExecutingAssembly())
  End Sub

#End Region

#Region " Load Logic To Run "

  ''' <summary>
  ''' Loads rules from a file.
  ''' </summary>
  ''' <param name="fileName"></param>
  ''' <remarks></remarks>
  Public Sub LoadRulesFromFile(ByVal fileName As String)
    LoadXmlRules(File.ReadAllText(fileName))
  End Sub

  ''' <summary>
  ''' Loads rules from Xml.
  ''' </summary>
  ''' <param name="rulesXml"></param>
  ''' <remarks></remarks>
  Public Sub LoadXmlRules(ByVal rulesXml As String)
    Dim doc As New XmlDocument
    doc.LoadXml(rulesXml)

    ' LoadXml runs before the clear, so malformed XML leaves the current rules and options in
    ' place. A failure while creating instances leaves the lists partly filled.
    Me.Rules.Clear()
    Options.Clear()

    For Each ruleNode As XmlNode In doc.SelectNodes("Configuration/Rules/*")
      ' The element name selects the rule type. The type needs a public constructor taking
      ' (RuleManager, XmlNode).
      Me.Rules.Add(DirectCast(Activator.CreateInstance(GetRuleTypeFromName(ruleNode.Name), Me, ruleNode), Rule))
    Next

    For Each optionNode As XmlNode In doc.SelectNodes("Configuration/Options/*")
      ' Options load after rules. Rule constructors do not read options; activeWhen is only
      ' evaluated at Run.
      Options.Add(DirectCast(Activator.CreateInstance(GetOptionTypeFromName(optionNode.Name), Me, optionNode), RuleOption))
    Next
  End Sub


#End Region

#Region " Analysis "

  Public Overridable Sub Run(ByVal context As RuleContext)
    For Each currentRule As Rule In Me.Rules
      ' Top-level rules have no parent output, so they get Nothing.
      currentRule.Run(context, Nothing)
    Next
  End Sub


#End Region

#Region " Rules "

  Public Sub RegisterRule(ByVal ruleType As Type)
    If Not ruleType.IsSubclassOf(GetType(Rule)) Then
      Throw New ArgumentException("The rule must inherit from Rule.", "ruleType")
    End If

    Dim name As String

    If ruleType.IsDefined(GetType(RuleNameAttribute), True) Then
      ' The attribute name takes precedence over the type name. Both are normalized the same way
      ' as the lookup.
      Dim att As RuleNameAttribute = DirectCast(ruleType.GetCustomAttributes(GetType(RuleNameAttribute), True)(0), RuleNameAttribute)
      name = att.RuleName.ToLower()
    Else
      name = ruleType.Name.ToLower()
    End If

    If name.EndsWith("rule") Then
      name = name.Remove(name.Length - 4)
    End If

    ' Registering the same name again replaces the earlier type, so the last registration wins.
    If m_RuleTypes.ContainsKey(name) Then
      m_RuleTypes.Remove(name)
    End If

    m_RuleTypes.Add(name, ruleType)
  End Sub

  Public Sub RegisterAssembly(ByVal asm As System.Reflection.Assembly)
    For Each type As System.Type In asm.GetTypes()
      If type.IsSubclassOf(GetType(Rule)) Then
        RegisterRule(type)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Return a Rule type based on its name.
  ''' </summary>
  ''' <param name="ruleName">Rule name.</param>
  ''' <returns></returns>
  ''' <remarks>The ruleName parameter is not case sensitive. Moreover, it does not matter if you suffix the rule name with "rule" or not.</remarks>
  Public Function GetRuleTypeFromName(ByVal ruleName As String) As Type
    Dim name As String = ruleName.ToLower()

    ' Same normalization as RegisterRule, so "Folder", "folder" and "FolderRule" all resolve to
    ' the same type.
    If name.EndsWith("rule") Then
      name = name.Remove(name.Length - 4)
    End If

    If m_RuleTypes.ContainsKey(name) Then
      Return m_RuleTypes(name)
    Else
      Throw New NotImplementedException(String.Format("The rule '{0}' is not supported.", ruleName))
    End If
  End Function

  ''' <summary>
  ''' Creates an instance of a rule based on its name.
  ''' </summary>
  ''' <param name="typeName"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function CreateRuleFromType(ByVal typeName As String, ByVal xmlNode As XmlNode) As Object
    Dim t As Type = GetRuleTypeFromName(typeName)
    Return Activator.CreateInstance(t, Me, xmlNode)
  End Function

#End Region

#Region " Options "

  ''' <summary>
  ''' Overridable so that subclasses can add option element names. Matching ignores case.
  ''' </summary>
  Public Overridable Function GetOptionTypeFromName(ByVal typeName As String) As System.Type
    Dim name As String = typeName.ToLower()

    If name = "boolean" Then
      Return GetType(BooleanOption)
    ElseIf name = "numeric" Then
      Return GetType(NumericOption)
    ElseIf name = "enum" Then
      Return GetType(EnumOption)
    ElseIf name = "string" Then
      Return GetType(StringOption)
    Else
      Throw New NotImplementedException(String.Format("The option type '{0}' is not supported.", typeName))
    End If
  End Function

  Public Function GetOption(ByVal optionName As String) As RuleOption
    ' The first option whose name matches, ignoring case, wins. Nothing is returned when no option
    ' matches.
    For Each opt As RuleOption In Options
      If String.Equals(opt.Name, optionName, StringComparison.InvariantCultureIgnoreCase) Then
        Return opt
      End If
    Next

    Return Nothing
  End Function

#End Region

#End Region

End Class

End Namespace
