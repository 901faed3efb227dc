' Rewrites one property value on configured resources so that it names the same enumeration member
' under a different lookup method. The constructor reads the resource type, the property name and
' the two lookup methods from XML attributes. InternalRun takes each resource of that type from
' the project's resource manager and keeps those that pass the rule's condition. For each one it
' resolves the enumeration through the resource's EnumFormat, finds the member using the old
' method and writes back the value the new method expects.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.CustomEnumerations
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Compatibility
Public Class EnumLookupMethodConversionRule
	Inherits ProjectConversionRule

	Private m_ResourceType As Type
	Private m_ResourceProperty As String
	Private m_FromLookupMethod As EnumLookupMethod
	Private m_ToLookupMethod As EnumLookupMethod

	''' <summary>
	''' Get/set the type of resources to look for.
	''' </summary>
	Public Property ResourceType As Type
		Get
			Return m_ResourceType
		End Get
		Set(ByVal value As Type)
			m_ResourceType = value
		End Set
	End Property

	''' <summary>
	''' Get/set the name of the property containing the enum member to convert.
	''' </summary>
	Public Property ResourceProperty As String
		Get
			Return m_ResourceProperty
		End Get
		Set(ByVal value As String)
			m_ResourceProperty = value
		End Set
	End Property

	''' <summary>
	''' Get/set the original <see cref="EnumLookupMethod">EnumLookupMethod</see>.
	''' </summary>
	Public Property FromLookupMethod As EnumLookupMethod
		Get
			Return m_FromLookupMethod
		End Get
		Set(ByVal value As EnumLookupMethod)
			m_FromLookupMethod = value
		End Set
	End Property

	''' <summary>
	''' Get/set the target <see cref="EnumLookupMethod">EnumLookupMethod</see>.
	''' </summary>
	Public Property ToLookupMethod As EnumLookupMethod
		Get
			Return m_ToLookupMethod
		End Get
		Set(ByVal value As EnumLookupMethod)
			m_ToLookupMethod = value
		End Set
	End Property

	''' <summary>
	''' Create a new instance of the <see cref="EnumLookupMethodConversionRule">EnumLookupMethodConversionRule</see> class.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Create a new instance of the <see cref="EnumLookupMethodConversionRule">EnumLookupMethodConversionRule</see> class.
	''' </summary>
	''' <param name="xmlNode">The <see cref="XmlNode">XmlNode</see> from which information will be loaded.</param>
	Public Sub New(ByVal xmlNode As XmlNode)
		MyBase.New(xmlNode)

		Dim resourceTypeName As String = XmlTools.GetAttributeValue("resourceType", xmlNode)
		' A type name that starts with a dot is relative to the configuration namespace, so
		' ".SomeResource" becomes "Braretix.Gpl.Model.Configuration.SomeResource".
		If resourceTypeName.StartsWith(".") Then
			resourceTypeName = "Braretix.Gpl.Model.Configuration" & resourceTypeName
		End If
		m_ResourceType = Type.GetType(resourceTypeName)
		m_ResourceProperty = XmlTools.GetAttributeValue("resourceProperty", xmlNode, String.Empty)
		' Both lookup methods default to ByMemberValue and are parsed ignoring case; an unknown
		' name makes Enum.Parse throw while the rule is being loaded, not while it runs.
		m_FromLookupMethod = [Enum].Parse(GetType(EnumLookupMethod), XmlTools.GetAttributeValue("fromLookupMethod", xmlNode, "ByMemberValue"), True)
		m_ToLookupMethod = [Enum].Parse(GetType(EnumLookupMethod), XmlTools.GetAttributeValue("toLookupMethod", xmlNode, "ByMemberValue"), True)
	End Sub

	Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platforms.Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		' With equal methods every value would map onto itself, so the whole scan is skipped.
		If FromLookupMethod <> ToLookupMethod Then
			Dim resources As List(Of ResourceUsageInfo) = project.ResourceManager.GetResources(m_ResourceType, True)
			For Each resource As ResourceUsageInfo In resources
				If EvaluateConditionOnObject(resource) Then
					Dim advancedConfigurableResource As AdvancedConfigurableResource = TryCast(resource, AdvancedConfigurableResource)
					' Only resources that pass the condition are type checked; one of the wrong
					' kind aborts the whole run.
					If advancedConfigurableResource Is Nothing Then
						Throw New InvalidOperationException("The EnumLookupMethodConversion rule only supports AdvancedConfigurableResource resources.")
					End If
					Dim objectProperty As ObjectProperty = advancedConfigurableResource.Properties(ResourceProperty)
					' A Nothing result is treated as a configuration error and stops the run.
					If objectProperty Is Nothing Then
						Throw New InvalidOperationException($"{ResourceProperty} is not as valid property of {m_ResourceType}")
					End If
					Dim enumeration As Enumeration = Nothing
					' Resources without an EnumFormat, or whose enumeration does not resolve in
					' this project, are left unchanged without error.
					Dim enumFormat As Shapes.Blocks.EnumFormat = TryCast(advancedConfigurableResource.ResourceFormat, Shapes.Blocks.EnumFormat)
					If enumFormat IsNot Nothing Then
						enumeration = enumFormat.GetEnumeration(project)
					End If
					If enumeration IsNot Nothing Then
						Dim enumMember As IEnumerationMember = enumeration.GetMemberFromNumericValue(objectProperty.Value, FromLookupMethod)
						' A stored value that matches no member under the old method is left as it
						' is.
						If enumMember IsNot Nothing Then
							Select Case ToLookupMethod
								Case EnumLookupMethod.ByMemberValue
									' Fixed members give their numeric value and range members
									' their start value; any other member kind leaves the property
									' untouched.
									Dim fixedValueMember As FixedValueEnumerationMember = TryCast(enumMember, FixedValueEnumerationMember)
									If fixedValueMember IsNot Nothing Then
										objectProperty.Value = fixedValueMember.NumericValue
									Else
										Dim rangeMember As RangeEnumerationMember = TryCast(enumMember, RangeEnumerationMember)
										If rangeMember IsNot Nothing Then
											objectProperty.Value = rangeMember.StartValue
										End If
									End If
								Case EnumLookupMethod.ByMemberIndex
									' The index is the zero-based list position: the third member
									' in the list gives 2.
									objectProperty.Value = enumeration.Members.IndexOf(enumMember)
								Case EnumLookupMethod.ByMemberNumber
									' The number is one-based, so the same third member gives 3.
									objectProperty.Value = enumeration.Members.IndexOf(enumMember) + 1
							End Select
						End If
					End If
				End If
			Next
		End If
		' A plain output is returned, so a following rule gets no object pairs from it.
		Return New ConversionRuleOutput(Me, parentOutput)
	End Function
End Class
End Namespace
