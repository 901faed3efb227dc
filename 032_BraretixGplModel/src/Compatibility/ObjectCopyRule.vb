Imports System.Globalization
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Xml
Imports Braretix.Shared.Properties

Namespace Compatibility
''' <summary>
''' Copy the value of a property to another. The target's property type can be whatever C# number type.
''' </summary>
Public Class ObjectCopyRule
	Inherits ProjectConversionRule

	Private m_FromPath As String
	Private m_ToPath As String
	Private m_FixedValue As Boolean
	Private m_ScaleFactor As Double
	Private m_Offset As Double

	''' <summary>
	''' Get/set the path to the source property.
	''' </summary>
	Public Property FromPath As String
		Get
			Return m_FromPath
		End Get
		Set(ByVal value As String)
			m_FromPath = value
		End Set
	End Property

	''' <summary>
	''' Get/set the path to the target property.
	''' </summary>
	Public Property ToPath As String
		Get
			Return m_ToPath
		End Get
		Set(ByVal value As String)
			m_ToPath = value
		End Set
	End Property

	''' <summary>
	''' Get/set a value specifying that the target property value will be set to the source path string.
	''' </summary>
	Public Property FixedValue As Boolean
		Get
			Return m_FixedValue
		End Get
		Set(ByVal value As Boolean)
			m_FixedValue = value
		End Set
	End Property

	''' <summary>
	''' Get/set the factor value.
	''' <remarks>Do not set value here to disable scale: set value to 0 or keep default value instead.</remarks>
	''' </summary>
	Public Property ScaleFactor As Double
		Get
			Return m_ScaleFactor
		End Get
		Set(ByVal value As Double)
			m_ScaleFactor = value
		End Set
	End Property

	''' <summary>
	''' Get/set the offset value.
	''' <remarks>Do not set value here to disable offset: set value to 0 or keep default value instead.</remarks>
	''' </summary>
	Public Property Offset As Double
		Get
			Return m_Offset
		End Get
		Set(ByVal value As Double)
			m_Offset = value
		End Set
	End Property

	''' <summary>
	''' Create a new instance of the <see cref="ObjectCopyRule">ObjectCopyRule</see> class.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Create a new instance of the <see cref="ObjectCopyRule">ObjectCopyRule</see> class.
	''' </summary>
	''' <param name="xmlNode">The <see cref="XmlNode">XmlNode</see> from which information will be loaded.</param>
	Public Sub New(ByVal xmlNode As XmlNode)
		MyBase.New(xmlNode)

		' Only the text "true", in any letter case, turns on fixed mode.
		m_FixedValue = String.Equals(XmlTools.GetAttributeValue("fixed", xmlNode, "false"), "true", StringComparison.InvariantCultureIgnoreCase)
		m_FromPath = XmlTools.GetAttributeValue("from", xmlNode)
		m_ToPath = XmlTools.GetAttributeValue("to", xmlNode)
		' A missing scale or offset reads as 0, which switches that step off.
		Dim scaleText As String = XmlTools.GetAttributeValue("scale", xmlNode, 0.0)
		m_ScaleFactor = Double.Parse(scaleText, CultureInfo.InvariantCulture)
		Dim offsetText As String = XmlTools.GetAttributeValue("offset", xmlNode, 0.0)
		m_Offset = Double.Parse(offsetText, CultureInfo.InvariantCulture)
	End Sub

	Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platforms.Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		If TypeOf parentOutput Is IObjectPairsProvider Then
			For Each pair As KeyValuePair(Of Object, Object) In DirectCast(parentOutput, IObjectPairsProvider).GetObjectPairs()
				If EvaluateConditionOnObject(pair.Key) Then
					Dim sourceValue As Object

					' Set a fixed value or a "sourceValue" to a target property. sourceValue could be a property.
					If FixedValue Then
						' In fixed mode the from attribute text is itself the value, not a path.
						sourceValue = FromPath
					Else
						sourceValue = ObjectTools.GetObjectFromQuery(pair.Key, FromPath)
					End If

					' Allow the source value to be scaled.
					If ScaleFactor <> 0 Then
						sourceValue = sourceValue * ScaleFactor
					End If
					' Allow the source value to be offset.
					If Offset <> 0 Then
						sourceValue = sourceValue + Offset
					End If

					' Text after the last slash names the property, and the part before it is
					' resolved from the pair's value. Without a slash, the property is looked up
					' on the pair's value itself.
					Dim targetPropertyIndex As Integer = ToPath.LastIndexOf("/")
					Dim pathToTargetObject As String
					Dim targetObject As Object = pair.Value
					If targetPropertyIndex = -1 Then
						pathToTargetObject = ToPath
					Else
						pathToTargetObject = ToPath.Substring(targetPropertyIndex + 1)
						targetObject = ObjectTools.GetObjectFromQuery(targetObject, ToPath.Remove(targetPropertyIndex))
					End If
					Dim targetPropertyInfo As Reflection.PropertyInfo = Nothing
					Dim props() As Reflection.PropertyInfo = targetObject.GetType().GetProperties()
					' When several properties share the name, one typed Object is preferred.
					' Otherwise the first one found is used.
					For Each info As Reflection.PropertyInfo In props
						If String.Equals(info.Name, pathToTargetObject) Then
							If targetPropertyInfo Is Nothing Then
								targetPropertyInfo = info
							Else
								If info.PropertyType Is GetType(Object) Then
									targetPropertyInfo = info
									Exit For
								End If
							End If
						End If
					Next
					' The value is converted to the property's type, so a scaled Double can be
					' stored in an integer property.
					sourceValue = Convert.ChangeType(sourceValue, targetPropertyInfo.PropertyType)
					targetPropertyInfo.SetValue(targetObject, sourceValue, Nothing)
					' A target that is an ObjectProperty is saved immediately.
					If TypeOf targetObject Is Braretix.Shared.Properties.ObjectProperty Then
						CType(targetObject, Braretix.Shared.Properties.ObjectProperty).Save()
					End If
				End If
			Next
		End If

		Return New ConversionRuleOutput(Me, parentOutput)
	End Function

End Class
End Namespace
