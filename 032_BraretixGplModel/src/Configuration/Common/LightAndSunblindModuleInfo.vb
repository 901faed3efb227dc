' Builds a light-and-sunblind module description from one XML node. The constructor reads the
' name, module type, numeric id and optional platform condition from attributes, then expands
' brace placeholders in the name. It then fills the input, light output, sunblind output and
' property lists from child elements. The lists start empty with the object and are filled only
' during construction, and callers receive the live lists. IsSupported depends on the expanded
' name not being empty, and IsPlatformCompatible tests the stored condition against a platform.
Imports System.Reflection.BindingFlags
Imports System.Text.RegularExpressions

Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Odm

Namespace Configuration.Common
	Public Class LightAndSunblindModuleInfo

		#Region "Properties"
		Private m_LightAndSunblindModuleProperties As New List(Of LightAndSunblindPropertyInfo)

		Public ReadOnly Property LightAndSunblindModuleProperties() As List(Of LightAndSunblindPropertyInfo)
			Get
				Return m_LightAndSunblindModuleProperties
			End Get
		End Property

		Private m_ModuleInputs As New List(Of ModuleInputInfo)
		Public ReadOnly Property ModuleInputs() As List(Of ModuleInputInfo)
			Get
				Return Me.m_ModuleInputs
			End Get
		End Property

		Private m_LightOutputs As New List(Of LightOutputInfo)
		Public ReadOnly Property LightOutputs() As List(Of LightOutputInfo)
			Get
				Return Me.m_LightOutputs
			End Get
		End Property

		Private m_SunblindOutputs As New List(Of SunblindOutputInfo)
		Public ReadOnly Property SunblindOutputs() As List(Of SunblindOutputInfo)
			Get
				Return Me.m_SunblindOutputs
			End Get
		End Property

		Private m_Name As String

		Public ReadOnly Property Name() As String
			Get
				Return m_Name
			End Get
		End Property

		Private m_ModuleType As String

		Public ReadOnly Property ModuleType() As String
			Get
				Return Me.m_ModuleType
			End Get
		End Property

		Private m_PlatformCondition As String

		''' <summary>
		''' True only when the name is still non-empty after placeholder expansion; a missing name
		''' attribute defaults to an empty string and so marks the module unsupported.
		''' </summary>
		Public ReadOnly Property IsSupported() As Boolean
			Get
				Return Not String.IsNullOrEmpty(Me.m_Name)
			End Get
		End Property

		Private m_Identifier As Integer
		Public ReadOnly Property Identifier() As Integer
			Get
				Return Me.m_Identifier
			End Get
		End Property

		#End Region

		#Region "Constructors"
		Public Sub New(ByVal node As Xml.XmlNode)
			Me.m_Name = [Shared].Xml.XmlTools.GetAttributeValue("name", node, String.Empty)
			Me.m_ModuleType = [Shared].Xml.XmlTools.GetAttributeValue("moduleType", node, "Unknown")
			' A missing id falls back to -1; an id that is present but not numeric makes
			' Int32.Parse throw.
			Me.m_Identifier = Int32.Parse([Shared].Xml.XmlTools.GetAttributeValue("id", node, "-1"))
			Me.m_PlatformCondition = [Shared].Xml.XmlTools.GetAttributeValue("platformCondition", node)

			' Matches placeholders such as {Key} or {Key:Fallback}; the key cannot contain
			' whitespace, a colon or a closing brace, and the fallback runs up to the closing
			' brace. Example: when no property matches, "Dimmer {Foo:Generic}" becomes "Dimmer
			' Generic", and "{Foo}" with no fallback is removed.
			Dim pattern As String = "\{(\s*)?(?<key>[^}:\s]+)\s*(:\s*(?<defaultValue>[^}]+))?(\s*)?\}"
			Dim matches As MatchCollection = Regex.Matches(Me.m_Name, pattern, RegexOptions.RightToLeft)
			For Each match As Match In matches
				If match.Groups("key").Success Then
					' The key is looked up as a public property name on OdmInfo and read with no
					' instance, so it is expected to be a shared property.
					Dim info As System.Reflection.PropertyInfo = GetType(OdmInfo).GetProperty(match.Groups("key").Value)
					If info Is Nothing Then
						Me.m_Name = Me.m_Name.Replace(match.Value, match.Groups("defaultValue").Value)
					Else
						Dim odmName As String = info.GetValue(Nothing, Nothing)
						' A null or empty value replaces the whole name, not just the placeholder,
						' which leaves IsSupported false.
						If String.IsNullOrEmpty(odmName) Then
							Me.m_Name = odmName
						Else
							Me.m_Name = Me.m_Name.Replace(match.Value, odmName)
						End If
					End If
				End If
			Next

			For Each moduleInputElement As Xml.XmlNode In node.SelectNodes("ModuleInput")
				Me.m_ModuleInputs.Add(New ModuleInputInfo(moduleInputElement))
			Next

			'Add the light output
			For Each lightOutputElement As Xml.XmlNode In node.SelectNodes("LightOutput")
				Me.m_LightOutputs.Add(New LightOutputInfo(lightOutputElement))
			Next

			'Add the sunblind output
			For Each sunblindOutputElement As Xml.XmlNode In node.SelectNodes("SunblindOutput")
				Me.m_SunblindOutputs.Add(New SunblindOutputInfo(sunblindOutputElement))
			Next
			
			' The XPath union returns both property kinds in document order, so they share one
			' list.
			For Each propertyElement As Xml.XmlNode In node.SelectNodes("UserProperty|SystemProperty")
				Me.m_LightAndSunblindModuleProperties.Add(New LightAndSunblindPropertyInfo(propertyElement))
			Next
		End Sub
		#End Region

		#Region "Methods"
		''' <summary>
		''' Checks if the device is compatible
		''' </summary>
		Public Function IsPlatformCompatible(ByVal platform As Platforms.Platform) As Boolean
			' Without a condition, the module counts as compatible with every platform.
			If Not String.IsNullOrEmpty(Me.m_PlatformCondition) Then
				Return [Shared].Tools.ObjectTools.IsFilterFits(platform, Me.m_PlatformCondition)
			Else
				Return True
			End If
		End Function
		#End Region
	End Class
End Namespace
