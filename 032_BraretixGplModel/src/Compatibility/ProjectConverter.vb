Imports Braretix.Gpl.Model.Compatibility
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Gpl.Model.Platforms
Imports System.Xml
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports System.Reflection
Imports System.IO
Imports System.Text

Namespace Compatibility

    ''' <summary>
    ''' Represents the converter used to migrate one project from one platform to another.
    ''' </summary>
    ''' <remarks>
    '''	Rules are retrieved in the Rules/ function on the XML file at location:
    ''' "Resources\Braretix.Gpl.Model.ConversionRules.xml"
    ''' </remarks>
    Public NotInheritable Class ProjectConverter

#Region "Fields"
		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Caches the rules to improve performance when executing conversions.
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Private Shared _DefaultConversionRules As List(Of ProjectConversionRule)

		''' <summary>
		''' Keys are lower-case rule names with any trailing "rule" removed. The table is shared by
		''' all converters.
		''' </summary>
		Private Shared _RuleTypes As Dictionary(Of String, Type) = New Dictionary(Of String, Type)()

		Private m_Rules As List(Of ProjectConversionRule)

#End Region

#Region "Properties"
		''' <summary>
		''' Gets the conversion rules currently loaded.
		''' </summary>
		Public ReadOnly Property Rules() As List(Of ProjectConversionRule)
			Get
				Return Me.m_Rules
			End Get
		End Property
#End Region

#Region "Free To All functions"
		''' <summary>
		''' The built-in rules are registered before any lookup. A later RegisterRule with the same
		''' key replaces one of them.
		''' </summary>
		Shared Sub New()
			RegisterRule(GetType(BlockConversionRule))
			RegisterRule(GetType(PortRemapRule))
			RegisterRule(GetType(ConversionRuleGroup))
			RegisterRule(GetType(AdvancedResourceCopyRule))
			RegisterRule(GetType(ResourcePropertyCopyRule))
			RegisterRule(GetType(FindResourcePairRule))
			RegisterRule(GetType(ObjectCopyRule))
			RegisterRule(GetType(CallMethodRule))
			RegisterRule(GetType(DeleteBlockRule))
			RegisterRule(GetType(EnumToStateTextRule))
			RegisterRule(GetType(StateTextToEnumRule))
			RegisterRule(GetType(ChangePortFormatRule))
			RegisterRule(GetType(EnumLookupMethodConversionRule))
		End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Registers a new rule type for the conversion process.
        ''' </summary>
        ''' <param name="ruleType">Type of the new rule.</param>
        ''' <remarks>
        ''' The new rule type must inherit from <see cref="ProjectConversionRule">ProjectConversionRule</see>.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Sub RegisterRule(ByVal ruleType As Type)
			' IsSubclassOf is False for ProjectConversionRule itself, so the base class cannot be
			' registered.
			If Not ruleType.IsSubclassOf(GetType(ProjectConversionRule)) Then
				Throw New ArgumentException("The rule must inherit from ProjectConversionRule.", "ruleType")
			End If

			Dim ruleName As String

			' A RuleNameAttribute overrides the class name as the XML element name.
			If ruleType.IsDefined(GetType(RuleNameAttribute), True) Then
				'Get the rule name from the attribute
				ruleName = CType(ruleType.GetCustomAttributes(GetType(RuleNameAttribute), True)(0), RuleNameAttribute).RuleName.ToLower()
			Else
				'Get the rule name from the class name
				ruleName = ruleType.Name.ToLower()
			End If

			'Remove the RULE extension to the rule name (if specified)
			If ruleName.EndsWith("rule") Then
				' For example, "BlockConversionRule" becomes "blockconversionrule" and then
				' "blockconversion".
				ruleName = ruleName.Remove(ruleName.Length - 4)
			End If

			'Replace the rule type if the rule name already exists.
			If _RuleTypes.ContainsKey(ruleName) Then
				' The last registration for a key wins.
				_RuleTypes.Remove(ruleName)
			End If
			_RuleTypes.Add(ruleName, ruleType)
		End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Returns the type corresponding to a rule's name.
        ''' </summary>
        ''' <param name="ruleName">Name of the rule to retrieve.</param>
        ''' <returns>Type in which the rule is.</returns>
        ''' <remarks>
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function GetRuleTypeFromName(ByVal ruleName As String) As Type
			Dim ruleType As Type
			' The same normalization as RegisterRule, so "BlockConversion" and
			' "blockconversionrule" resolve to the same type.
			Dim name As String = ruleName.ToLower()

			'Remove the RULE extension to the rule name (if specified)
			If name.EndsWith("rule") Then
				name = name.Remove(name.Length - 4)
			End If

			If _RuleTypes.ContainsKey(name) Then
				ruleType = _RuleTypes(name)
			Else
				' An unknown element name aborts the whole rules load.
				Throw New NotImplementedException(String.Format("The conversion rule '{0}' is not supported.", ruleName))
			End If
			Return ruleType
		End Function
#End Region

#Region "Instance Methods"

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Creates a new instance of <see cref="ProjectConverter">ProjectConverter</see>.
		''' </summary>
		''' <remarks>
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub New()

		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Loads the default rules in the resources file.
		''' </summary>
		''' <remarks>
		''' This function reads the file "Resources\Braretix.Gpl.Model.ConversionRules.xml" to find the rules list.
		''' </remarks>
		''' -----------------------------------------------------------------------------
		Public Sub LoadDefaultRules()
			' The embedded file is parsed once per process, and later converters get a copy of the
			' cached list. The list is copied, but the rule objects in it are shared.
			If _DefaultConversionRules Is Nothing Then
				Dim xml As String
                Using resourceStream As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream("Braretix.Gpl.Model.ConversionRules.xml")
                    Dim buffer(CInt(resourceStream.Length - 1)) As Byte
                    resourceStream.Read(buffer, 0, buffer.Length)
                    xml = System.Text.Encoding.ASCII.GetString(buffer)
                End Using

                LoadXmlRules(xml)
                ' A copy is cached so that later loads into m_Rules do not change the cached
                ' defaults.
                _DefaultConversionRules = New List(Of ProjectConversionRule)(Me.m_Rules)
            Else
                Me.m_Rules = New List(Of ProjectConversionRule)(_DefaultConversionRules)
            End If
        End Sub

        ''' <summary>
        ''' Loads a conversion rules file.
        ''' </summary>
        ''' <param name="fileName">The file to load.</param>
        Public Sub LoadRulesFromFile(ByVal fileName As String)
            LoadXmlRules(File.ReadAllText(fileName))
		End Sub

		''' <summary>
		''' Loads a conversion rules file.
		''' </summary>
		''' <param name="rulesXml">Xml string that represents the rules file.</param>
		Public Sub LoadXmlRules(ByVal rulesXml As String)
			Dim rulesDocument As New XmlDocument()
			' Each load replaces the rules already loaded instead of appending to them.
			Me.m_Rules = New List(Of ProjectConversionRule)()

			rulesDocument.LoadXml(rulesXml)

			' Only direct children of the root Rules element become top-level rules, kept in file
			' order.
			For Each node As XmlNode In rulesDocument.SelectNodes("Rules/*")
				Me.m_Rules.Add(CType(Activator.CreateInstance(ProjectConverter.GetRuleTypeFromName(node.Name), node), ProjectConversionRule))
			Next
		End Sub

		''' <summary>
		''' Converts a project from one platform to another.
		''' </summary>
		''' <param name="project">Project to convert.</param>
		''' <param name="platform">New platform to apply.</param>
		Public Sub ConvertProject(ByVal project As Project, ByVal platform As Platform)
			For Each rule As ProjectConversionRule In Me.m_Rules
				' Top-level rules receive Nothing as parent output, so rules that require a parent
				' output throw if placed here.
				rule.Run(project, platform, Nothing)
			Next
		End Sub

		''' <summary>
		''' Converts a codeSnippet into to a destination project's platform.
		''' </summary>
		''' <param name="snippet">Code snippet to be converted. Will be overwritten with the converted snippet.</param>
		''' <param name="destinationProject">Destination project which holds the destination platform.</param>
		Public Sub ConvertCodeSnippet(ByVal snippet As CodeLibrary.CodeSnippetPlaceHolder, ByVal destinationProject As Project)
			Dim destinationPlatform As Platform = destinationProject.DevicePlatform

			' The snippet is converted inside a throwaway project that has the destination
			' platform and measurement system.
			Using tempProject As New TemporaryProject()
				tempProject.MeasurementSystem = destinationProject.MeasurementSystem
				Using tempComp As New Blocks.SimpleCompositeBlock()
					tempProject.Documents.Add(New DrawingDocument())
					tempProject.SetDevicePlatform(destinationPlatform)
					CType(tempProject.Documents(0), DrawingDocument).Shapes.Add(tempComp)

					' Exported ports become the composite's own ports; every other item becomes a
					' shape inside it.
					For Each item As IGraphicalObject In snippet.Snippet
						If TypeOf item Is ExportedInputPort Then
							tempComp.InputPorts.Add(CType(item, IPort))
						ElseIf TypeOf item Is ExportedOutputPort Then
							tempComp.OutputPorts.Add(CType(item, IPort))
						Else
							tempComp.Shapes.Add(CType(item, Shape))
						End If
					Next

                    ' Only writable managers receive the snippet's enumerations. Their keys are
                    ' recorded so those enumerations can later be replaced by the managers' lists.
                    Dim allImports As List(Of CustomEnumerations.IEnumerationManager) = destinationPlatform.GetEnumerationManagers(tempProject)
                    Dim allManagers As List(Of CustomEnumerations.IEnumerationManager) = New List(Of CustomEnumerations.IEnumerationManager)(From m As CustomEnumerations.IEnumerationManager In allImports
                                                                Where Not m.IsReadOnly)
                    Dim importedManagerKeys As New List(Of String)

                    For Each manager As CustomEnumerations.IEnumerationManager In allManagers
                        manager.Enumerations.AddRange(snippet.Enumerations.Where(Function(e As CustomEnumerations.Enumeration)
                                                                                     If e.ManagerKey = manager.ManagerKey Then
                                                                                         ' A key is added once per matching enumeration, so
                                                                                         ' the list can hold duplicates; only Contains is
                                                                                         ' used on it.
                                                                                         importedManagerKeys.Add(e.ManagerKey)
                                                                                         Return True
                                                                                     End If

                                                                                     Return False
                                                                                 End Function))
                    Next

                    'Add all the resources
                    tempProject.ResourceManager.UsedResources.AddRange(snippet.Resources)

                    'Remove unsupported resources
                    tempProject.ResourceManager.RemoveUnsupportedResources(destinationPlatform, True)

                    Call ConvertProject(tempProject, destinationPlatform)

                    ' Unsupported resources are removed both before and after conversion, so the
                    ' second pass drops those that remain unsupported once the rules have run.
                    tempProject.ResourceManager.RemoveUnsupportedResources(destinationPlatform, True)

                    'Clear the placeholder code snippet
                    snippet.ResourceRelations.Clear()
                    ' The snippet is emptied only after the conversion has finished, so an
                    ' exception during conversion leaves it unchanged.
                    snippet.Resources.Clear()
                    snippet.Snippet.Clear()

                    'Remove the imported enumerations; they are added back with their managers
                    For Each enumeration In snippet.Enumerations.ToArray
                        ' Enumerations whose key belongs to no writable manager are kept as they
                        ' were.
                        If importedManagerKeys.Contains(enumeration.ManagerKey) Then
                            snippet.Enumerations.Remove(enumeration)
                        End If
                    Next

                    'Apply the new project
                    For Each shape As Shape In tempComp.Shapes
                        snippet.Snippet.Add(shape)
                    Next

                    For Each port As ExportedInputPort In tempComp.InputPorts
                        snippet.Snippet.Add(port)
                    Next

                    For Each port As ExportedOutputPort In tempComp.OutputPorts
                        snippet.Snippet.Add(port)
                    Next

					snippet.Resources.AddRange(tempProject.ResourceManager.UsedResources)
					snippet.ResourceRelations.AddRange(tempProject.ResourceManager.Relations)

					'Add the new enumerations
					For Each managerKey As CustomEnumerations.IEnumerationManager In allManagers
						' This adds every enumeration each writable manager holds, including ones
						' it had before the import, not only the snippet's.
						snippet.Enumerations.AddRange(managerKey.Enumerations)
					Next
				End Using

			End Using
		End Sub

#End Region

	End Class

End Namespace
