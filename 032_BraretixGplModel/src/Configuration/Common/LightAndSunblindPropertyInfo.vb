' Parses the XML description of a light or sunblind property, and the light and sunblind outputs
' that contain such properties, into read-only objects. All values are read in the constructors,
' with defaults for missing attributes, and never change afterwards. An output's properties come
' from its UserProperty and SystemProperty child elements, and the element name alone decides
' whether a property is visible. A "values" attribute is split into a numeric-keyed text table for
' enumerated properties.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Xml
Imports System.Globalization
Imports System.Xml

Namespace Configuration.Common
	Public Class LightAndSunblindPropertyInfo

		Public Sub New(ByVal node As XmlNode)
			m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
			' A missing nameSize gives -1.
			m_NameSize = Int32.Parse(XmlTools.GetAttributeValue("nameSize", node, -1))
			m_BoundProperty = XmlTools.GetAttributeValue("bindTo", node, String.Empty)
			' Missing unit attributes default to the NoUnits value.
			m_BaseUnitId = Int32.Parse(XmlTools.GetAttributeValue("baseUnitId", node, EngineeringUnits.NoUnits))
			m_UnitId = Int32.Parse(XmlTools.GetAttributeValue("unitId", node, EngineeringUnits.NoUnits))
			m_ConfigUnitId = Int32.Parse(XmlTools.GetAttributeValue("configUnitId", node, EngineeringUnits.NoUnits))
			' A missing bound falls back to the Double extremes, written with the round-trip "r"
			' format so parsing gives back exactly MinValue or MaxValue; parsing uses the
			' invariant culture.
			m_MinimumValue = Double.Parse(XmlTools.GetAttributeValue("minValue", node, [Double].MinValue.ToString("r", CultureInfo.InvariantCulture)), CultureInfo.InvariantCulture)
			m_MaximumValue = Double.Parse(XmlTools.GetAttributeValue("maxValue", node, [Double].MaxValue.ToString("r", CultureInfo.InvariantCulture)), CultureInfo.InvariantCulture)
			m_SyncWithProjectUnit = CBool(XmlTools.GetAttributeValue("syncUnitWithProject", node, False))
			' A UserProperty element is visible and any other element name, such as
			' SystemProperty, is hidden; ConfigureResourceProperties always applies defaults to
			' hidden properties.
			m_Visible = node.Name.Equals("UserProperty", StringComparison.InvariantCultureIgnoreCase)
			m_DisplayMode = Int32.Parse(XmlTools.GetAttributeValue("displayMode", node, 0))
			' Nothing when no value attribute exists; otherwise the attribute text, except "NaN"
			' in any casing, which is replaced by Double.NaN just below.
			m_DefaultValue = XmlTools.GetAttributeValue("value", node, Nothing)
			m_ForceDefaultValue = CBool(XmlTools.GetAttributeValue("forceValue", node, False))
			m_Tag = XmlTools.GetAttributeValue("tag", node, String.Empty)

			If String.Equals(CStr(m_DefaultValue), "NaN", StringComparison.InvariantCultureIgnoreCase) Then m_DefaultValue = [Double].NaN


			' The type is parsed case-insensitively only when present; otherwise m_Type keeps the
			' enum's default value, and an unknown name throws.
			If XmlTools.GetAttributeValue("type", node, String.Empty) <> String.Empty Then
				m_Type = CType([Enum].Parse(GetType(LightAndSunblindPropertyType), XmlTools.GetAttributeValue("type", node), True), LightAndSunblindPropertyType)
			End If

			' Expected form is "key=text;key=text"; for example "0=Off;1=On" yields {0: "Off", 1:
			' "On"}. Pieces without exactly one "=" or with a non-numeric key are skipped.
			Dim pairArray() As String = Split(XmlTools.GetAttributeValue("values", node, String.Empty), ";")

			For ii = 0 To pairArray.Length - 1
				Dim singlePairArray = Split(pairArray(ii), "=")
				Dim key As Double
				' Double.TryParse here uses the current culture, and a repeated key makes
				' Dictionary.Add throw.
				If singlePairArray.Length = 2 AndAlso Double.TryParse(singlePairArray(0), key) Then EnumerationValues.Add(key, singlePairArray(1))
			Next
		End Sub

		Private m_Type As LightAndSunblindPropertyType
		Public ReadOnly Property Type As LightAndSunblindPropertyType
			Get
				Return m_Type
			End Get
		End Property


		Private m_Name As String

		Public ReadOnly Property Name As String
			Get
				Return m_Name
			End Get
		End Property

		Private m_NameSize As Integer

		Public ReadOnly Property NameSize As Integer
			Get
				Return m_NameSize
			End Get
		End Property


		Private m_BoundProperty As String

		Public ReadOnly Property BoundProperty As String
			Get
				Return m_BoundProperty
			End Get
		End Property

		Private m_BaseUnitId As Integer

		Public ReadOnly Property BaseUnitId As Integer
			Get
				Return m_BaseUnitId
			End Get
		End Property

		Private m_UnitId As Integer

		Public ReadOnly Property UnitId As Integer
			Get
				Return m_UnitId
			End Get
		End Property

		Private m_ConfigUnitId As Integer

		Public ReadOnly Property ConfigUnitId As Integer
			Get
				Return m_ConfigUnitId
			End Get
		End Property

		Private m_MinimumValue As Double

		Public ReadOnly Property MinimumValue As Double
			Get
				Return m_MinimumValue
			End Get
		End Property

		Private m_MaximumValue As Double

		Public ReadOnly Property MaximumValue As Double
			Get
				Return m_MaximumValue
			End Get
		End Property

		''' <summary>
		''' Filled only by the constructor; empty when no values attribute exists.
		''' </summary>
		Private m_EnumerationValues As New Dictionary(Of Double, String)

		Public ReadOnly Property EnumerationValues As Dictionary(Of Double, String)
			Get
				Return m_EnumerationValues
			End Get
		End Property

		Private m_Visible As Boolean

		Public ReadOnly Property Visible As Boolean
			Get
				Return m_Visible
			End Get
		End Property

		Private m_DisplayMode As Integer

		Public ReadOnly Property DisplayMode As Integer
			Get
				Return m_DisplayMode
			End Get
		End Property

		''' <summary>
		''' Holds either the raw attribute text, Double.NaN or Nothing.
		''' </summary>
		Private m_DefaultValue As Object

		Public ReadOnly Property DefaultValue As Object
			Get
				Return m_DefaultValue
			End Get
		End Property

		Private m_SyncWithProjectUnit As Boolean

		Public ReadOnly Property SyncWithProjectUnit As Boolean
			Get
				Return m_SyncWithProjectUnit
			End Get
		End Property

		Private m_ForceDefaultValue As Boolean

		Public ReadOnly Property ForceDefaultValue As Boolean
			Get
				Return m_ForceDefaultValue
			End Get
		End Property

		Private m_Tag As String

		Public ReadOnly Property Tag As String
			Get
				Return m_Tag
			End Get
		End Property
	End Class

	''' <summary>
	''' One light output read from XML: its name, numeric type id, handler name and its property
	''' definitions.
	''' </summary>
	Public Class LightOutputInfo

		Public Sub New(ByVal node As XmlNode)
			m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
			' A missing typeId gives 0; non-numeric text makes CInt throw.
			m_TypeId = CInt(XmlTools.GetAttributeValue("typeId", node, "0"))
			m_PropertyChangeHandler = XmlTools.GetAttributeValue("propertyChangeHandler", node, String.Empty)

			' The union selects both child element kinds in document order, keeping the
			' visible/hidden split decided per element.
			Dim ioProperties = node.SelectNodes("UserProperty|SystemProperty")

			For Each prop As XmlNode In ioProperties
				m_LightOutputProperties.Add(New LightAndSunblindPropertyInfo(prop))
			Next prop
		End Sub

		Private m_LightOutputProperties As New List(Of LightAndSunblindPropertyInfo)

		Public ReadOnly Property LightOutputProperties As List(Of LightAndSunblindPropertyInfo)
			Get
				Return m_LightOutputProperties
			End Get
		End Property

		Private m_Name As String

		Public ReadOnly Property Name As String
			Get
				Return m_Name
			End Get
		End Property

		Private m_TypeId As Integer

		Public ReadOnly Property TypeId As Integer
			Get
				Return m_TypeId
			End Get
		End Property

		Private m_PropertyChangeHandler As String

		Public ReadOnly Property PropertyChangeHandler As String
			Get
				Return m_PropertyChangeHandler
			End Get
		End Property

	End Class

	''' <summary>
	''' One sunblind output read from XML: its name, numeric type id and its property definitions,
	''' parsed the same way as a light output but without a change handler.
	''' </summary>
	Public Class SunblindOutputInfo

		Public Sub New(ByVal node As XmlNode)
			m_Name = XmlTools.GetAttributeValue("name", node, String.Empty)
			m_TypeId = CInt(XmlTools.GetAttributeValue("typeId", node, "0"))

			' UserProperty and SystemProperty children are both taken, in document order.
			Dim sunblindProperties = node.SelectNodes("UserProperty|SystemProperty")

			For Each prop As XmlNode In sunblindProperties
				m_SunblindOutputProperties.Add(New LightAndSunblindPropertyInfo(prop))
			Next prop
		End Sub

		Private m_SunblindOutputProperties As New List(Of LightAndSunblindPropertyInfo)

		Public ReadOnly Property SunblindOutputProperties As List(Of LightAndSunblindPropertyInfo)
			Get
				Return m_SunblindOutputProperties
			End Get
		End Property

		Private m_Name As String

		Public ReadOnly Property Name As String
			Get
				Return m_Name
			End Get
		End Property

		Private m_TypeId As Integer

		Public ReadOnly Property TypeId As Integer
			Get
				Return m_TypeId
			End Get
		End Property

	End Class
End Namespace
